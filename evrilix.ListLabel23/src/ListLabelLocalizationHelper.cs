/*
 * Maps raw field identifiers to display names for each language ID, combining table-name
 * translations from a separate helper with this helper's own identifier translations.
 * ListLabelIdentifierLocalizationHelper stores each translation in its per-LCID collection and
 * also sends it to Parent.Core. SetupComplexIdentifier builds the display form of a dotted
 * identifier for every known LCID through GetComplexItemDisplayString. That method splits the
 * identifier on '@', ':' and '.' and hands each piece to GetPairedItemDisplayString or to the
 * table helper. ListLabelLocalizationHelper is the plain variant used for table names, and it
 * registers entries the same way.
 */
namespace evrilix.ListLabel23
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;

    using evrilix.ListLabel23.DataProviders;

    /// <summary>
    /// Identifier dictionary whose entries for dotted names are derived from table and field
    /// translations rather than only added by hand.
    /// </summary>
    public sealed class ListLabelIdentifierLocalizationHelper : ListLabelLocalizationHelperBase,
        evrilix.ListLabel23.IQueryableIdentifierTranslationList,
        evrilix.ListLabel23.IQueryableTranslationList,
        evrilix.ListLabel23.ITranslationList
    {
        /// <summary>
        /// Translates the table part of an identifier, while this helper translates the field part;
        /// it is set once in the constructor.
        /// </summary>
        private ListLabelLocalizationHelper tableLocalizationHelper = null;
        /// <summary>
        /// Table names read from the data provider on first need and then reused for the life of
        /// the instance; Clear does not reset them.
        /// </summary>
        private List<string> _tableNames;

        internal ListLabelIdentifierLocalizationHelper(ListLabel myParent, ListLabelLocalizationHelper myTableLocalizationHelper)
            : base(myParent, LlDictionaryType.Identifier)
        {
            tableLocalizationHelper = myTableLocalizationHelper;
        }

        /// <summary>
        /// Union of this helper's LCIDs and the table helper's LCIDs, in that order and without
        /// duplicates; built lazily by SetupComplexIdentifier.
        /// </summary>
        private List<int> _LCIDSuperset;

        public override void Clear()
        {
            base.Clear();
            // Dropping the union makes the next SetupComplexIdentifier rebuild it from the current
            // LCIDs of both helpers.
            _LCIDSuperset = null;
        }

        public override void Add(string itemName, string itemDisplayName)
        {
            // An entry added without a language ID is stored under LCID 0.
            Add(itemName, itemDisplayName, 0);
        }

        public override void Add(string itemName, string itemDisplayName, int LCID)
        {
            // An ArgumentException from either step is swallowed, so a failure after the indexer
            // assignment leaves the local entry set but not passed to the core.
            try
            {
                // Assigning through the indexer replaces an existing translation for the same
                // itemName instead of failing on the duplicate.
                this[LCID][itemName] = itemDisplayName;
                Parent.Core.LlLocAddDictionaryEntry(LCID, itemName, itemDisplayName, LlDictionaryType.Identifier);
            }
            catch (ArgumentException)
            {
            }
        }


        /// <summary>
        /// Friendly-Name-Para1[TAB]Para1.FriendlyName ... -->
        /// Identifier1[TAB]Para1.Identifier1 ...
        /// </summary>
        private string GetPairedItemDisplayString(string pairedItem, int LCID)
        {
            // A direct translation of the whole paired item is passed to GetItemDisplayName with
            // false and wins if it is non-empty.
            string retVal = GetItemDisplayName(pairedItem, false, LCID);
            if (retVal.Length > 0)
                return retVal;

            // Support children of children
            int tabIndex;
            string parentTableName = null;
            string childTableName = null;
            // Relation qualifiers are tab-separated: the first segment names the parent, and each
            // later segment names a child whose last dotted part is appended after "_".
            if (Parent._originalRelationQualifiersDictionary.TryGetValue(pairedItem, out var pairedParameters))
            {
                tabIndex = pairedParameters.IndexOf('\t', 0);
                parentTableName = string.Empty;
                childTableName = string.Empty;

                if (tabIndex != -1)
                {
                    parentTableName = pairedParameters.Substring(0, tabIndex);

                    //First parent name
                    string localizedParentName = GetPairedItemDisplayString(parentTableName, LCID);
                    if (localizedParentName.Length > 0)
                        retVal += localizedParentName;

                    // Children are handled only while the parent resolved to a non-empty name, so
                    // an untranslatable parent skips the whole qualifier chain.
                    while (localizedParentName.Length > 0 && tabIndex != -1)
                    {
                        //Then multiple child names
                        int nextTabIndex = pairedParameters.IndexOf('\t', tabIndex + 1);
                        if (nextTabIndex == -1)
                            childTableName = pairedParameters.Substring(tabIndex + 1, pairedParameters.Length - tabIndex - 1);
                        else
                            childTableName = pairedParameters.Substring(tabIndex + 1, nextTabIndex - tabIndex - 1);

                        tabIndex = pairedParameters.LastIndexOf('.');
                        string pairedTableName = pairedParameters.Substring(0, tabIndex);
                        string localizedChildName = GetPairedItemDisplayString(pairedTableName + "." + childTableName, LCID);

                        if ((localizedChildName.Length > 0))
                        {
                            tabIndex = localizedChildName.LastIndexOf('.');
                            string qualifierName = localizedChildName.Substring(tabIndex + 1, localizedChildName.Length - tabIndex - 1);

                            retVal += "_" + qualifierName;
                        }

                        tabIndex = nextTabIndex;
                    }
                }


                if (retVal.Length > 0)
                    return retVal;
            }

            // Fallback path: split at the last dot into table part and field part, e.g.
            // "Orders.Items.Price" gives "Orders.Items" and "Price".
            tabIndex = pairedItem.LastIndexOf('.');
            parentTableName = pairedItem.Substring(0, tabIndex);
            
            var dataProvider = Parent.GetDataProvider();
            if ((dataProvider != null) && parentTableName.Contains("."))
            {
                // Listing the provider's tables costs a pass over dataProvider.Tables, so it is
                // done once and cached.
                if (_tableNames == null)
                {
                    _tableNames = new List<string>();
                    foreach (ITable tableRow in dataProvider.Tables)
                        _tableNames.Add(tableRow.TableName);
                }

                // Trailing dotted segments are removed until a known table remains; with table
                // "Orders" known, "Orders.Items" shrinks to "Orders" and tabIndex ends up at that
                // cut.
                while (parentTableName.Contains(".") && !_tableNames.Contains(parentTableName))
                {
                    tabIndex = parentTableName.LastIndexOf('.');
                    parentTableName = parentTableName.Substring(0, tabIndex);
                }

                // If no prefix is a known table, the split falls back to the last dot of the whole
                // item.
                if (!_tableNames.Contains(parentTableName))
                {
                    tabIndex = pairedItem.LastIndexOf('.');
                    parentTableName = pairedItem.Substring(0, tabIndex);
                }

            }

            // The field part is everything after the chosen cut, so the earlier example yields
            // "Items.Price".
            childTableName = pairedItem.Substring(tabIndex + 1, pairedItem.Length - tabIndex - 1);

            // Both lookups pass true, and their results are joined with a dot.
            return tableLocalizationHelper.GetItemDisplayName(parentTableName, true, LCID) + "." + GetItemDisplayName(childTableName, true, LCID);
        }

        /// <summary>
        /// Identifier1[TAB]Para1.Identifier1 ... -->
        /// Friendly1[TAB]Para1.FriendlyName1 ...
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string GetComplexItemDisplayString(string complexItem, int LCID, string parentTable)
        {
            string retVal = "";

            // A name without a dot is a single identifier; if a parent table is given, the
            // qualified "parentTable.item" translation is tried first, and only its part after the
            // first dot is kept.
            if (complexItem.IndexOf('.') == -1)
            {
                if (!string.IsNullOrEmpty(parentTable))
                {
                    string testItemName = GetItemDisplayName(parentTable + "." + complexItem, false, LCID);
                    if (testItemName.Length != 0)
                        return testItemName.Split(new char[] { '.' }, 2)[1];
                }

                return GetItemDisplayName(complexItem, true, LCID);
            }


            // Find the first '@' and ':' separators.
            var firstArrobaIndex = complexItem.IndexOf("@");
            var firstColonIndex = complexItem.IndexOf(":");

            if ((firstArrobaIndex != -1) || (firstColonIndex != -1))
            {
                if (firstArrobaIndex != -1)
                {
                    string[] resultArray = complexItem.Split(new char[] { '@' }, 2);
                    
                    retVal += GetPairedItemDisplayString(resultArray[0], LCID) + "@";

                    resultArray = resultArray[1].Split(new char[] { ':' }, 2);
                    retVal += GetPairedItemDisplayString(resultArray[0], LCID);

                    if (resultArray.Length > 1)
                    {
                        retVal += ":";
                        
                        // The parent table for the recursion comes from the untranslated text
                        // before the first dot.
                        string localizedMasterTableName = resultArray[0].Split(new char[] { '.' }, 2)[0];
                        retVal += GetComplexItemDisplayString(resultArray[1], LCID, localizedMasterTableName);
                    }
                }
                else if (firstColonIndex != -1)
                {
                    //ArgumentOutOfRangeException can be thrown here
                    //due to "Access denied for data provider field" error or another reason. In case of error we won't get any
                    //data source fields to this table and this exception will be thrown further.
                    string[] resultArray = complexItem.Split(new char[] { ':' }, 2);

                    // With only a colon, the part before it is treated as a table name and the
                    // rest is resolved recursively without a parent table.
                    retVal += tableLocalizationHelper.GetItemDisplayName(resultArray[0], true, LCID) + ":";
                    retVal += GetComplexItemDisplayString(resultArray[1], LCID, String.Empty);
                }
            }
            else
                retVal += GetPairedItemDisplayString(complexItem, LCID);

            return retVal;
        }

        public void SetupComplexIdentifier(string itemName)
        {
            // Only dotted identifiers get derived translations, and none are set up while the core
            // has a file pending print.
            if (!itemName.Contains("."))
                return;

            if (!string.IsNullOrEmpty(Parent.Core.FileNamePendingPrint))
                return;

            if (_LCIDSuperset == null)
            {
                _LCIDSuperset = new List<int>();
                _LCIDSuperset.AddRange(LCIDs);

                foreach (int LCID in tableLocalizationHelper.LCIDs)
                {
                    if (!_LCIDSuperset.Contains(LCID))
                        _LCIDSuperset.Add(LCID);
                }
            }

            // The union is built before this check, so it reflects the LCIDs present at the first
            // call even when both dictionaries are still empty.
            if (Empty && tableLocalizationHelper.Empty)
                return;

            try
            {
                // Any exception ends the loop silently, so LCIDs after the one that failed get no
                // entry for this item.
                foreach (int LCID in _LCIDSuperset)
                {
                    string retVal = GetComplexItemDisplayString(itemName, LCID, string.Empty);
                    // A result identical to the input adds nothing, which avoids entries that map
                    // a name to itself.
                    if (retVal != itemName)
                        Add(itemName, retVal, LCID);
                }
            }
            catch
            {
            }
        }
    }

    /// <summary>
    /// Dictionary for a single type given at construction, such as the table names used by the
    /// identifier helper.
    /// </summary>
    public sealed class ListLabelLocalizationHelper : ListLabelLocalizationHelperBase
    {
        internal ListLabelLocalizationHelper(ListLabel myParent, LlDictionaryType glossaryType)
            : base(myParent, glossaryType)
        {
        }

        public override void Add(string itemName, string itemDisplayName)
        {
            Add(itemName, itemDisplayName, 0);
        }

        public override void Add(string itemName, string itemDisplayName, int LCID)
        {
            // Unlike the identifier helper, this uses Add on the per-LCID collection rather than
            // indexer assignment, and no exception is caught here.
            this[LCID].Add(itemName, itemDisplayName);
            Parent.Core.LlLocAddDictionaryEntry(LCID, itemName, itemDisplayName, DictionaryType);
        }
    }
}
