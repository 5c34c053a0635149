/*
 * Passes each IDataProvider member straight through to the provider held in Provider, so the
 * wrapper answers exactly as that provider does.
 */
using System.Collections.ObjectModel;

namespace evrilix.ListLabel23.DataProviders
{
    internal abstract class DataProviderWrapper : IDataProvider
    {
        /// <summary>
        /// A derived type must set this before any member is used, since each member reads it on
        /// every call.
        /// </summary>
        protected IDataProvider Provider { get; set; }

        #region IDataProvider Members

        public bool SupportsAnyBaseTable
        {
            get { return Provider.SupportsAnyBaseTable; }
        }

        public ReadOnlyCollection<ITable> Tables
        {
            get { return Provider.Tables; }
        }

        public ReadOnlyCollection<ITableRelation> Relations
        {
            get { return Provider.Relations; }
        }

        public ITable GetTable(string tableName)
        {
            return Provider.GetTable(tableName);
        }

        public ITableRelation GetRelation(string relationName)
        {
            return Provider.GetRelation(relationName);
        }

        #endregion
    }

}
