/*
 * Extends a DbStructure model from an IDataProvider and turns a DbTableInfo into a
 * DbTableInfoWithColumns, with flags that set whether binary columns are suppressed and whether
 * columns load lazily.
 */
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.DataProviders;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public interface IDbStructureAnalyzer
    {
        DbStructure ExtendDbModelFromDataProvider(DbStructure existingModel, IDataProvider dataProvider);

        bool SuppressBinaryColumns { get; set; }
        bool LazyLoadColumns { get; set; }
        DbTableInfoWithColumns ExtendTableInfoWithColumns(DbTableInfo baseInfo);
    }
}
