using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.ListLabel23.DataProviders
{
    using TableList = List<ITable>;
    using RelationList = List<ITableRelation>;

    /// <summary>
    /// Merges several providers into one. Provider order matters: for tables, relations and
    /// lookups, the first provider that knows a name wins.
    /// </summary>
    public sealed class DataProviderCollection : IDataProvider, ICanHandleUsedIdentifiers, ICollection<IDataProvider>, ISupplyBaseTables, ICanHandleUsedRelations, ICrossRelationProvider
    {
        private readonly Collection<IDataProvider> _providers;
        private readonly List<ICrossProviderTableRelation> _crossProviderRelations;

        public DataProviderCollection()
        {
            _providers = new Collection<IDataProvider>();
            _crossProviderRelations = new List<ICrossProviderTableRelation>();
        }


        #region IDataProvider Members

        bool IDataProvider.SupportsAnyBaseTable
        {
            get
            {
                // Reports true only if every provider does. An empty collection therefore reports
                // true.
                foreach (IDataProvider p in _providers)
                {
                    if (!p.SupportsAnyBaseTable)
                    {
                        // Because we have to locate the base table in all our underlying providers, and all relations
                        // that we know of are those of our direct providers, the base table must be present in at
                        // least one of our underlying providers.
                        return false;
                    }
                }

                return true;
            }
        }

        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                TableList newReadOnlyTables = new TableList();
                List<string> tableNameResolver = new List<string>(); // used for e.g. NTables (can't go through newReadOnlyTables for resolving)

                foreach (IDataProvider p in _providers)
                {
                    IEnumerable<ITable> providerTables = p.Tables;
                    if (providerTables != null)
                    {
                        foreach (ITable t in providerTables)
                        {
                            // A table name already taken by an earlier provider is dropped, so a
                            // later provider's table of the same name is hidden.
                            if (!tableNameResolver.Contains(t.TableName))
                            {
                                newReadOnlyTables.Add(t);
                                tableNameResolver.Add(t.TableName);
                            }
                        }
                    }
                }

                return newReadOnlyTables.AsReadOnly();
            }
        }

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations
        {
            get
            {
                RelationList newRelations = new RelationList();
                List<string> relationNameResolver = new List<string>(); // used for e.g. NRelations (can't go through relations for resolving)

                foreach (IDataProvider p in _providers)
                {
                    IEnumerable<ITableRelation> providerRelations = p.Relations;
                    if (providerRelations != null)
                    {
                        foreach (ITableRelation r in providerRelations)
                        {
                            // Same rule as for tables: the first provider to supply a relation
                            // name wins.
                            if (!relationNameResolver.Contains(r.RelationName))
                            {
                                newRelations.Add(r);
                                relationNameResolver.Add(r.RelationName);
                            }
                        }
                    }
                }
                // Cross-provider relations are appended after the provider relations without the
                // name check, so a name clash yields two entries.
                foreach (ICrossProviderTableRelation r in _crossProviderRelations)
                {
                    newRelations.Add(r);
                }

                return newRelations.AsReadOnly();
            }
        }

        ITable IDataProvider.GetTable(string tableName)
        {
            // Returns null when no provider has the table, unlike GetRelation, which throws.
            foreach (IDataProvider p in _providers)
            {
                ITable table = p.GetTable(tableName);
                if (table != null) return table;
            }
            return null; // table not found
        }

        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            // Provider relations are searched before cross-provider relations, so a provider
            // relation of the same name shadows a cross-provider one.
            foreach (IDataProvider p in _providers)
            {
                ITableRelation relation = p.GetRelation(relationName);
                if (relation != null) return relation;
            }
            foreach (CrossProviderTableRelation relation in _crossProviderRelations)
            {
                if (relation.RelationName == relationName) return relation;
            }
            throw new LL_InvalidOperation_Exception("Tried to get relation '" + relationName + "' which does not exist in any of the data providers.");
        }

        #endregion

        #region ICanHandleUsedIdentifiers Members

        void ICanHandleUsedIdentifiers.SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            // Only this collection understands cross-relation identifiers, so they are stripped
            // before the list is passed to the providers. Without cross relations the list is
            // passed on unchanged.
            if (_crossProviderRelations.Count > 0)
            {
                List<string> newIdentifiers = new List<string>();
                foreach (string i in identifiers)
                {
                    if (!((ICrossRelationProvider)this).IsCrossRelationIdentifier(i))
                    {
                        newIdentifiers.Add(i);
                    }
                }
                identifiers = newIdentifiers.AsReadOnly();
            }
            foreach (IDataProvider p in _providers)
            {
                ICanHandleUsedIdentifiers needsId = p as ICanHandleUsedIdentifiers;
                if (needsId != null) needsId.SetUsedIdentifiers(identifiers);
            }
        }

        #endregion

        #region ICollection<IDataProvider> Members

        public void Add(IDataProvider item)
        {
            _providers.Add(item);
        }

        public void Clear()
        {
            _providers.Clear();
        }

        public bool Contains(IDataProvider item)
        {
            return _providers.Contains(item);
        }

        public void CopyTo(IDataProvider[] array, int arrayIndex)
        {
            _providers.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return _providers.Count; }
        }

        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        public bool Remove(IDataProvider item)
        {
            return _providers.Remove(item);
        }

        #endregion

        #region IEnumerable<IDataProvider> Members

        public IEnumerator<IDataProvider> GetEnumerator()
        {
            return _providers.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return ((IEnumerable<IDataProvider>)this).GetEnumerator();
        }

        #endregion

        #region ISupplyBaseTables Members

        ReadOnlyCollection<string> ISupplyBaseTables.GetBaseTableList()
        {
            List<string> baseTableNames = new List<string>();
            foreach (IDataProvider p in _providers)
            {
                // Only providers that restrict their base tables contribute. Providers that accept
                // any table add nothing.
                if (!p.SupportsAnyBaseTable)
                {
                    if (p is ISupplyBaseTables)
                    {
                        baseTableNames.AddRange((p as ISupplyBaseTables).GetBaseTableList());
                    }
                    else // fail save
                    {
                        // Without ISupplyBaseTables, the provider's first table is taken as its
                        // base table.
                        baseTableNames.Add(p.Tables[0].TableName);
                    }
                }
            }
            return baseTableNames.AsReadOnly();
        }

        #endregion

        #region ICanHandleUsedRelations Members

        void ICanHandleUsedRelations.SetUsedRelations(ReadOnlyCollection<string> relations)
        {
            // The same relation list goes to every provider that accepts it, without filtering per
            // provider.
            foreach (IDataProvider p in _providers)
            {
                ICanHandleUsedRelations needsRelations = p as ICanHandleUsedRelations;
                if (needsRelations != null) needsRelations.SetUsedRelations(relations);
            }
        }

        #endregion

        #region ICrossRelationsProvider Members

        /// <summary>
        /// Creates a relation from any Table in one data provider to any Table in another data provider.
        /// </summary>
        /// <param name="relationName">Relation name that can be used in script code</param>
        /// <param name="parentProvider">The data provider responsible for the parent table.</param>
        /// <param name="parentTableName">The name of the parent Table.</param>
        /// <param name="parentColumnName">A Column in the parent Table that is used to identify the corresponding rows in the child Table.
        /// </param>
        /// <param name="childProvider">The data provider responsible for the child table.</param>
        /// <param name="childTableName">The name of the child Table.</param>
        /// <param name="childColumnName">A Column in the child Table that is used to identify the corresponding rows in the parent Table.
        /// </param>
        public void AddCrossProviderRelation(string relationName,
                                             IDataProvider parentProvider, string parentTableName, string parentColumnName,
                                             IDataProvider childProvider, string childTableName, string childColumnName)
        {
            // Both providers must already be in the collection, so call Add first. Otherwise
            // ArgumentException is thrown.
            if (!_providers.Contains(parentProvider) || !_providers.Contains(childProvider))
            {
                throw new ArgumentException("Both the parent and the child table's data providers must be added to " +
                                            "the collection before defining cross-data provider relations.");
            }

            // The constructor probes both tables and throws if the child table cannot be filtered.
            CrossProviderTableRelation relation = new CrossProviderTableRelation(relationName, parentProvider,
                                                                                 parentTableName, parentColumnName,
                                                                                 childProvider, childTableName,
                                                                                 childColumnName);
            _crossProviderRelations.Add(relation);
        }

        bool ICrossRelationProvider.IsCrossRelationIdentifier(string identifier)
        {
            // Cross-relations are resolved using the special syntax: [child.col@parentTable.parentCol] (if the
            // expression has to be positioned within an identifier that contains numbers or other special chars it can
            // be extended with [parentTable.parentCol]:anything; for example [crmOptions.crmValue@Person.ID]:name
            // Therefore all that remains for this function to do is checking whether the given identifier matches
            // child.col@parentTable.parentCol

            foreach (CrossProviderTableRelation crossRelation in _crossProviderRelations)
            {
                if (crossRelation.Matches1to1Identifier(identifier)) return true;
            }
            return false;
        }

        void ICrossRelationProvider.NotifyTableUsedIdentifiersChanged(string tableName)
        {
            foreach (ICrossProviderTableRelation crosspRelation in _crossProviderRelations)
            {
                // Drops the cached column indexes of every relation that uses the table, so the
                // next lookup searches the columns again.
                crosspRelation.InvalidateColumnsLayoutCache(tableName);
            }
        }


        #endregion
    }
}
