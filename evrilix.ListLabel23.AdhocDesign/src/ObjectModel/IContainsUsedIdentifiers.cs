/*
 * Lets internal objects report the tables and columns they reference into a shared
 * IUsedIdentifierList.
 */
namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    internal interface IContainsUsedIdentifiers
    {
        void ExtractUsedIdentifiers(IUsedIdentifierList result);
    }
}
