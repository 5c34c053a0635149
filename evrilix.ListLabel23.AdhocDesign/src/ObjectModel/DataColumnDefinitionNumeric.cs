/*
 * Numeric column that builds a currency, percentage or plain number formatter with its decimal
 * count on the target, except for Count aggregates.
 */
using evrilix.ListLabel23.Dom;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class DataColumnDefinitionNumeric : DataColumnDefinition
	{
		#region Public Properties

		[EnumDataType(typeof(NumericColumnFormats))]
		public NumericColumnFormats Formatting { get; set; }

		public int DecimalPlaces { get; set; }

		public string CurrencySymbol { get; set; }
		#endregion

		#region Public Methods

		public override void ApplyOutputFormatter(evrilix.ListLabel23.Dom.PropertyOutputFormatterBase target, AggregateFunctions? aggregateType)
		{
			base.ApplyOutputFormatter(target, aggregateType);

			// Only Count results skip formatting; a null aggregate, used for a plain data cell, is
			// not Count, so those cells are still formatted.
			if (aggregateType != AggregateFunctions.Count)
			{
				// A format value with no case below leaves the target unchanged.
				switch (this.Formatting)
				{
					case NumericColumnFormats.Currency:
						PropertyOutputFormatterDouble currencyFormatter = new PropertyOutputFormatterCurrency(target);
						// Decimal places are passed as text, so 2 becomes "2".
						currencyFormatter.CountOfDecimals = this.DecimalPlaces.ToString();
						break;
					case NumericColumnFormats.Percentage:
						var percentFormatter = new PropertyOutputFormatterPercentage(target);
						percentFormatter.CountOfDecimals = this.DecimalPlaces.ToString();
						break;
					case NumericColumnFormats.Numeric:
						var numberFormatter = new PropertyOutputFormatterDouble(target);
						numberFormatter.CountOfDecimals = this.DecimalPlaces.ToString();
						break;
				}
			}
		}
		#endregion
	}
}
