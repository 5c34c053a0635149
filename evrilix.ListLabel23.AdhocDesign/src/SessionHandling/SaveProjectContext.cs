namespace evrilix.ListLabel23.AdhocDesign.SessionHandling
{
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;

    /// <summary>
    /// Implements the context in which a project should be saved.
    /// </summary>
    public class SaveProjectContext
    {
        /// <summary>
        /// Gets the project to save.
        /// </summary>
        /// <remarks>
        /// This can be used to capture information about the project.
        /// </remarks>
        public AdhocProject Project { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SaveProjectContext"/> class.
        /// </summary>
        /// <param name="project">the project to be saved.</param>
        public SaveProjectContext(AdhocProject project)
        {
            // The project may be null; SaveProject in the repository session reads its Title
            // without a check.
            this.Project = project;
        }
    }
}
