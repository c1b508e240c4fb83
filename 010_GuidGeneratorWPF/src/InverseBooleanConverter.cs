/*
 * Negates a bool for one-way bindings; ConvertBack throws.
 */
using System;
using System.Windows.Data;
using System.Globalization;

namespace GuidGeneratorWPF {
    public class InverseBooleanConverter : IValueConverter {
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture) {
            // The target type must be exactly bool, so binding to a bool? property such as
            // IsChecked throws.
            if (targetType != typeof(bool))
                throw new InvalidOperationException("The target must be a boolean");

            return !(bool)value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) {
            throw new NotSupportedException();
        }

        #endregion
    }
}
