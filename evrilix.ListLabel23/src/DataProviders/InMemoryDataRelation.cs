/*
 * Records one relation that InMemoryDataProvider.AddRelation registers under a unique name. At
 * Init, InMemoryDataProvider passes these names on to its base AddRelation.
 */
namespace evrilix.ListLabel23.DataProviders
{
    internal struct InMemoryDataRelation
    {
        public string RelationName;
        public string ParentColumnName;
        public string ChildColumnName;
        public string ParentTableName;
        public string ChildTableName;

        /// <summary>
        /// The parameter order (relation, parent table, child table, parent column, child column)
        /// differs from the order in which the fields are declared.
        /// </summary>
        public InMemoryDataRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
        {
            RelationName = relationName;
            ParentColumnName = parentColumnName;
            ChildColumnName = childColumnName;
            ParentTableName = parentTableName;
            ChildTableName = childTableName;
        }
    }
}
