/*
 * Converts between a numeric factor and its percent text for WPF bindings: Convert multiplies by
 * 100 and rounds to one decimal place, and ConvertBack strips a trailing percent sign and divides
 * by 100.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;
using System.Globalization;

namespace evrilix.ListLabel23.Wpf
{
    internal class FactorToPercentageConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {

            // Example: 1.234 becomes 123.4 and is shown as "123.4%". The value must be a boxed
            // double, or the cast throws.
            double percent = ((double)value) * 100.0;
            return string.Format("{0}%", Math.Round(percent, 1));
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {

            String strValue = value.ToString();
            // A trailing "%" is dropped if present, so "150" and "150%" are both read as 150.
            if (strValue.EndsWith("%"))
                strValue = strValue.Substring(0, strValue.Length - 1);

            Double percent = 0.0;
            try
            {
                percent = System.Convert.ToDouble(strValue);
            }
            catch (FormatException)
            {
                // Text that does not parse yields a factor of 1, which is 100%. Parsing uses the
                // thread's current culture, not the culture argument.
                return 1;
            }

            return percent / 100;
        }

    }
}
