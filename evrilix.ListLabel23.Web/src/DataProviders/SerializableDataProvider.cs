/*
 * Declares plain data-transfer types that carry filter translation, native aggregate requests and
 * results, and row-query options as JSON. None of them has behaviour beyond holding values. The
 * EditorBrowsable and Browsable attributes keep them out of IntelliSense and property grids.
 * Newtonsoft.Json reads and writes them through their public properties.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Newtonsoft.Json;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23.Web.DataProviders
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [JsonObject]
    public class TransformedFilterSyntaxElement
    {
        /// <summary>
        /// There is no parameterless constructor, so Json.NET has to build the object through this
        /// one by matching its parameters to the Value and AssignedParameterName properties.
        /// </summary>
        public TransformedFilterSyntaxElement(string value, object assignedParamName)
        {
            this.Value = value;
            this.AssignedParameterName = assignedParamName;
        }

        public string Value
        {
            get;
            set;
        }

        /// <summary>
        /// This is typed as object, so after deserialization it holds whatever Json.NET makes of
        /// the JSON token, such as a string or a long, not necessarily the type that was written.
        /// </summary>
        public object AssignedParameterName
        {
            get;
            set;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [JsonObject]
    public class SupportsNativeAggregateResult
    {
        public NativeAggregateFunction Function
        {
            get;
            set;
        }
        public bool IsSupported
        {
            get;
            set;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [JsonObject]
    public class SerializableExecuteNativeAggregateFunctionArguments
    {
        public NativeAggregateFunction Function
        {
            get;
            set;
        }

        public string TableName
        {
            get;
            set;
        }

        public string Expression
        {
            get;
            set;
        }

        public string Filter
        {
            get;
            set;
        }

        /// <summary>
        /// Each element comes back from JSON as Json.NET's default type for its token, for example
        /// whole numbers as long.
        /// </summary>
        public object[] FilterParameters
        {
            get;
            set;
        }

        public bool Distinct
        {
            get;
            set;
        }

        public string Parameter1
        {
            get;
            set;
        }

        public string Parameter2
        {
            get;
            set;
        }
        public string CurrentId
        {
            get;
            set;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [JsonObject]
    public class CheckNativeAggregateFunctionResult
    {
        public string ErrorText
        {
            get;
            set;
        }
        public bool IsValid
        {
            get;
            set;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [JsonObject]
    public class GetTableRowsParameters
    {
        /// <summary>
        /// The short JsonProperty names are the actual JSON keys, so the other side of the exchange
        /// must use sd, f, uids, afe, afp, dc and mrc rather than the property names.
        /// </summary>
        [JsonProperty("sd")]
        public string SortDescription
        {
            get;
            set;
        }

        [JsonProperty("f")]
        public string Filter
        {
            get;
            set;
        }

        [JsonProperty("uids")]
        public IList<string> UsedIdentifiers
        {
            get;
            set;
        }

        [JsonProperty("afe")]
        public string AdvancedFilterExpression
        {
            get;
            set;
        }

        [JsonProperty("afp")]
        public IList<Object> AdvancedFilterParameters
        {
            get;
            set;
        }

        [JsonProperty("dc")]
        public Boolean DistinctQuery
        {
            get;
            set;
        }

        /// <summary>
        /// No range check is made here; the value is carried as given.
        /// </summary>
        [JsonProperty("mrc")]
        public int MaximumRecordCount
        {
            get;
            set;
        }
    }
}
