using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;

namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// Contains the parameters for native calculation of a <see cref="DataProviderField">field</see> of report data with the <see cref="DataProviderBase.ExecuteNativeAggregateFunction"/> method.
    /// </summary>
    [DebuggerDisplay("{Function}({Parameter1}, {Parameter2})  -->  {Filter}")]
    public class ExecuteNativeAggregateFunctionArguments
    {
        /// <summary>
        /// Gets the aggregate function of <see cref="DataProviderBase.ExecuteNativeAggregateFunction"/> to be executed natively.
        /// </summary>
        public NativeAggregateFunction Function { get; private set; }

        /// <summary>
        /// Gets the title of the currently processed table from within the List &amp; Label report.
        /// </summary>
        public string TableName { get; private set; }

        /// <summary>
        /// Gets the expression provided for the aggregate function.
        /// </summary>
        public string Expression { get; private set; }

        /// <summary>
        /// Gets a list of fields that are used to calculate the aggregate result (includes fields used in <see cref="Expression"/> and <see cref="Filter"/>).
        /// </summary>
        public ReadOnlyCollection<string> UsedIdentifiers { get; private set; }

        /// <summary>
        /// Gets an expression that is used to restrict which records of the <see cref="TableName"/> table are considered when calculating the aggregate (<c>null</c> if no filter was specified).
        /// </summary>
        public string Filter { get; private set; }

        /// <summary>
        /// Gets a collection of parameters to be used when evaluating the filter (or <c>null</c>, if no filter was specified).
        /// </summary>
        public object[] FilterParameters { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether the aggregate should include only distict values of the <see cref="Expression"/>.
        /// </summary>
        public bool Distinct { get; private set; }

        /// <summary>
        /// Gets a "serialized" argument list of an aggregate function.
        /// </summary>
        public string Parameter1 { get; private set; }

        /// <summary>
        /// Gets an additional "serialized" argument list of an aggregate function (which natively supports two arguments).
        /// </summary>
        public string Parameter2 { get; private set; }

        /// <summary>
        /// Identifies the currently processed record of the respective <see cref="TableName" />.
        /// May be used to implement native running totals, for example.
        /// </summary>
        public string CurrentId { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ExecuteNativeAggregateFunctionArguments"/> class.
        /// </summary>
        /// <param name="function">The aggregate function.</param>
        /// <param name="tableName">Table name of the <see cref="CurrentId"/> parameter.</param>
        /// <param name="expression">The expression where the aggregates should be found</param>
        /// <param name="usedIdentifiers">Fields used in the arguments specified by function and expression.</param>
        /// <param name="distinct">If <c>true</c>, identical values in expression are accounted for only once.</param>
        /// <param name="filter">A filter to apply to the evaluation.</param>
        /// <param name="filterParameters">Parameters to be used when evaluating the filter.</param>
        /// <param name="parameter1">Invariant culture serialization of the runtime type and value of the first argument (may be <c>null</c>)</param>
        /// <param name="parameter2">Invariant culture serialization of the runtime type and value of the second argument (may be <c>null</c>)</param>
        /// <param name="currentId">Identifies the currently processed record of the respective table.</param>

        public ExecuteNativeAggregateFunctionArguments(NativeAggregateFunction function, string tableName, string expression, ReadOnlyCollection<string> usedIdentifiers, bool distinct, string filter, object[] filterParameters, string parameter1, string parameter2, string currentId)
        {
            // Every value is stored exactly as passed, with no copy and no null check; the hash
            // below relies on TableName, Expression and CurrentId being non-null.
            this.Function = function;
            this.TableName = tableName;
            this.Expression = expression;
            this.Distinct = distinct;
            this.Filter = filter;
            this.FilterParameters = filterParameters;
            this.Parameter1 = parameter1;
            this.Parameter2 = parameter2;
            this.CurrentId = currentId;
            // UsedIdentifiers is stored here but is not part of ComputeFunctionCallHash, so two
            // calls differing only in their identifier lists hash alike.
            this.UsedIdentifiers = usedIdentifiers;
        }

        /// <summary>
        /// Computes a hash value base on the complete native aggregate function call signature function, table, expression... CurrentId.
        /// </summary>
        /// <returns>A hash value calculated with the FNV-1 method</returns>
        internal int ComputeFunctionCallHash()
        {
            // FNV-1 offset basis 2166136261 does not fit in int, so the unchecked cast
            // reinterprets its bits as a negative value (-2128831035) rather than failing.
            int hash = unchecked((int)2166136261);
            // Each step multiplies by the FNV prime 16777619 and then XORs in one field hash;
            // multiplying first is what makes this FNV-1 rather than FNV-1a. The wrap-around on
            // overflow is intended, hence unchecked.
            hash = unchecked((hash * 16777619) ^ this.Function.GetHashCode());
            // Any null TableName throws NullReferenceException here; only Filter, the parameters
            // and FilterParameters are guarded with a "[null]" substitute.
            hash = unchecked((hash * 16777619) ^ this.TableName.GetHashCode());
            hash = unchecked((hash * 16777619) ^ this.Expression.GetHashCode());
            // A null Filter hashes the same as a filter whose text is literally "[null]"; the same
            // holds for Parameter1, Parameter2 and each filter parameter.
            hash = unchecked((hash * 16777619) ^ (this.Filter ?? "[null]").GetHashCode());
            // Field order matters: swapping two lines changes every resulting hash, so callers
            // comparing hashes must be built from the same sequence.
            hash = unchecked((hash * 16777619) ^ this.Distinct.GetHashCode());
            // CheckNativeAggregateFunctionSyntaxArguments passes string.Empty here, so
            // syntax-check arguments never hit a null CurrentId.
            hash = unchecked((hash * 16777619) ^ this.CurrentId.GetHashCode());
            hash = unchecked((hash * 16777619) ^ (this.Parameter1 ?? "[null]").GetHashCode());
            hash = unchecked((hash * 16777619) ^ (this.Parameter2 ?? "[null]").GetHashCode());
            // A null array and an array holding a single null element both mix in "[null]" once
            // and so give the same hash; an empty array mixes in nothing at all.
            if (this.FilterParameters != null)
            {
                foreach (var item in this.FilterParameters)
                    hash = unchecked((hash * 16777619) ^ (item ?? "[null]").GetHashCode());
            }
            else
            {
                // String.GetHashCode is not guaranteed stable across processes or framework
                // builds, so this hash is only meaningful within one running process.
                hash = unchecked((hash * 16777619) ^ "[null]".GetHashCode());
            }

            return hash;
        }
    }

    /// <summary>
    /// Contains the parameters for syntax checking of <see cref="DataProviderField">field</see> of report data with the <see cref="DataProviderBase.CheckNativeAggregateFunctionSyntax"/> method.
    /// </summary>
    public sealed class CheckNativeAggregateFunctionSyntaxArguments : ExecuteNativeAggregateFunctionArguments
    {
        /// <summary>
        /// Used by the report designer to set the error descriptions of the syntax errors. The short form (used in dropdowns etc.) terminates with a ';'.
        /// </summary>
        public string ErrorText { get; set; }

        /// <summary>
        /// ErrorId is internal and has no setter call in this type; it sits beside ErrorText for
        /// the designer's use.
        /// </summary>
        internal uint ErrorId { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="CheckNativeAggregateFunctionSyntaxArguments"/> class.
        /// </summary>
        /// <param name="function">The aggregate function.</param>
        /// <param name="tableName">Table name of the <see cref="ExecuteNativeAggregateFunctionArguments.CurrentId"/> parameter.</param>
        /// <param name="expression">The expression where the aggregates should be found</param>
        /// <param name="usedIdentifiers">Fields used in the arguments specified by function and expression.</param>
        /// <param name="distinct">If <c>true</c>, identical values in expression are accounted for only once.</param>
        /// <param name="filter">A filter to apply to the evaluation.</param>
        /// <param name="filterParameters">Parameters to be used when evaluating the filter.</param>
        /// <param name="parameter1">Invariant culture serialization of the runtime type and value of the first argument (may be <c>null</c>)</param>
        /// <param name="parameter2">Invariant culture serialization of the runtime type and value of the second argument (may be <c>null</c>)</param>

        public CheckNativeAggregateFunctionSyntaxArguments(NativeAggregateFunction function, string tableName, string expression, ReadOnlyCollection<string> usedIdentifiers, bool distinct, string filter, object[] filterParameters, string parameter1, string parameter2)
            : base(function, tableName, expression, usedIdentifiers, distinct, filter, filterParameters, parameter1, parameter2, string.Empty)
        {
        }
    }
}
