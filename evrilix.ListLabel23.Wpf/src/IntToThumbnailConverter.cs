/*
 * Multi-binding converter that turns a viewer control and a page index into that page's thumbnail
 * by asking the control for it. Converting back is not supported.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;
using System.Globalization;

namespace evrilix.ListLabel23.Wpf
{
    internal class IntToThumbnailConverter : IMultiValueConverter
    {
        public object Convert(object[] value, Type targetType, object parameter, CultureInfo culture)
        {
            var owner = value[0] as ListLabelViewerControl;
            // If the first bound value is not a ListLabelViewerControl, no thumbnail is produced.
            if (owner == null)
                return null;

            // The second bound value must be a boxed int, or the unboxing cast throws.
            int nIndex = (int)value[1];

            return owner.GetThumbnail(nIndex);
        }

        public object[] ConvertBack(object value, Type[] targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
