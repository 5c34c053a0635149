/*
 * Holds the values used to connect to one configured database, plus flags telling which parts its
 * connection string has. The constructor fixes six flags, and the gated setters read them, so a
 * value for a part the connection string lacks is stored as null, and the DBConnection code that
 * applies these values skips nulls. The stored-procedure, parameter and delimiter settings start
 * unset and are filled in later from the extra CustomInfo settings.
 */
using System;
using System.CodeDom;

namespace GenericDB
{
    public class ConParams
    {
        /// <summary>
        /// Values entered for the connection; the string ones stay null until set, and five of them
        /// can only become non-null when the matching flag below is true.
        /// </summary>
        private string serverS;
        private string fileS;
        private string userS;
        private string passwordS;
        private string databaseS;
        private bool useServer;
        private bool useIntegratesSec;
        private string storedProcS;
        private string SQLdelimiterChar;

        /// <summary>
        /// Flags fixed at construction saying which parts the connection string has; storedProc and
        /// parameters are not set by the constructor and start false.
        /// </summary>
        private Boolean server;
        private Boolean file;
        private Boolean user;
        private Boolean password;
        private Boolean database;
        private Boolean intergratedSecurity;
        private Boolean storedProc;
        private Boolean parameters;

        public ConParams(Boolean server, Boolean file, Boolean user, Boolean password, Boolean database, Boolean intergratedSecurity)
        {
            this.server = server;
            this.file = file;
            this.user = user;
            this.password = password;
            this.database = database;
            this.intergratedSecurity = intergratedSecurity;
        }
        public String SQLDelmiter{
            get { return SQLdelimiterChar; }
            set {SQLdelimiterChar = value; }
        }
        public Boolean UseIntergratedSec
        {
            get { return useIntegratesSec; }
            set { useIntegratesSec = value; }
        }
        public Boolean UseServerAdress
        {
            get { return useServer; }
            set { useServer = value; }
        }
        public String StoredProcedure
        {
            get { return storedProcS; }
            set { storedProcS = value; }
        }
        public String ServerAdress
        {
            get { return serverS; }
            // Stores null instead of the value when the server flag is false; FilePath, UserName,
            // UserPassword and DatabaseName follow the same rule with their own flags.
            set { if (server) serverS = value; else serverS = null; }
        }
        /// <summary>
        /// Not gated by any flag: any value is kept, and a non-empty one is written under the Port
        /// key when the connection is set up.
        /// </summary>
        public String ServerPort { get; set; }
        public String FilePath
        {
            get { return fileS; }
            set { if (file)fileS = value; else fileS = null; }
        }
        public String UserName
        {
            get { return userS; }
            set { if (user)userS = value; else userS = null; }
        }
        public String UserPassword
        {
            get { return passwordS; }
            set { if (password)passwordS = value; else passwordS = null; }
        }
        public String DatabaseName
        {
            get { return databaseS; }
            set { if (database)databaseS = value; else databaseS = null; }
        }
        public Boolean CanStoredProcedure
        {
            get { return storedProc; }
            set { storedProc = value; }
        }
        public Boolean CanParameters
        {
            get { return parameters; }
            set { parameters = value; }
        }
        public Boolean NeedsServerAdress
        {
            get { return server; }
        }
        public Boolean NeedsFilePath
        {
            get { return file; }
        }
        public Boolean NeedsUserName
        {
            get { return user; }
        }
        public Boolean NeedsUserPassword
        {
            get { return password; }
        }
        public Boolean NeedsDatabaseName
        {
            get { return database; }
        }
        public Boolean NeedsIntergratedSecurity
        {
            get { return intergratedSecurity; }
        }
        /// <summary>
        /// Reads the same field as CanStoredProcedure, so setting that property also changes this
        /// one.
        /// </summary>
        public Boolean NeedsStoredProcedure
        {
            get { return storedProc; }
        }
    }
}
