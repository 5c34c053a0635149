/*
 * Accepts zoom text only when it ends in a percent sign and the rest parses, in the current
 * culture, as a non-negative number. Every failure returns the same message.
 */
using System;
using System.Windows.Controls;
using System.Globalization;

namespace evrilix.ListLabel23.Wpf
{
    internal class ZoomValidationRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            String strValue = value.ToString();
            // Unlike FactorToPercentageConverter.ConvertBack, the percent sign is required here:
            // "150" fails while "150%" passes.
            if (strValue.EndsWith("%"))
                strValue = strValue.Substring(0, strValue.Length - 1);
            else
                return new ValidationResult(false, "Value is not a valid zoom value!");

            Double zoomPercent = 0.0;
            try
            {
                zoomPercent = Convert.ToDouble(strValue);
            }
            catch (FormatException)
            {
                return new ValidationResult(false, "Value is not a valid zoom value!");
            }

            // Zero passes, as does any large positive value, while "-5%" fails.
            if (zoomPercent < 0.0)
                return new ValidationResult(false, "Value is not a valid zoom value!");

            return new ValidationResult(true, null);
        }

    }
}
