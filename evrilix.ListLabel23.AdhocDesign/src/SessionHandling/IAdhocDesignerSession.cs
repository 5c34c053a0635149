/*
 * Represents one designer session: its options, id and project type, reading and saving the
 * serialized project, the data schema, a check on user access, a job processor and its own temp
 * directory.
 */
using System;
using System.Security.Principal;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;

namespace evrilix.ListLabel23.AdhocDesign.SessionHandling
{
    public interface IAdhocDesignerSession
    {
        AdhocDesignerSessionOptionsBase Options { get; }
        string ProjectType { get; }
        string SessionId { get; }

        string GetProject();

        void SaveProject(string serializedProject, SaveProjectContext context);

        DbStructure GetDataSchema();

        bool CheckAccessFor(IPrincipal user);

        Converter.IAdhocDesignJobProcessor GetJobProcessor();

        string GetSessionSpecificTempDirectory();
    }
}
