/*
 * Maps a GuidFormats value to a bool for a button whose converter parameter names a format:
 * Convert yields true only when the value matches that format, and ConvertBack turns true back
 * into the format.
 */
using System.Windows.Data;
using System;
using System.Globalization;
using Guids;

namespace GuidGeneratorWPF {
    public class GuidFormatToBooleanConverter : IValueConverter {
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture) {
            if (!(value is GuidFormats))
                throw new InvalidOperationException("value must be a GuidFormats");

            if (parameter == null)
                throw new InvalidOperationException("parameter must not be null");

            GuidFormats guidFormat = (GuidFormats)value;
            GuidFormats expected;
            // The parameter is parsed from its string form, so XAML can pass a member name such as
            // "None".
            if (!Enum.TryParse<GuidFormats>(parameter.ToString(), out expected))
                throw new InvalidOperationException("parameter must parse to a GuidFormats");

            // With the parameter "None", a bound value of None gives true and any other format
            // gives false.
            return guidFormat == expected;
        }

        /// <summary>
        /// An unchecked button (false) yields null instead of a format, and a value that is not a
        /// bool throws.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) {
            if (!(value is bool))
                throw new InvalidOperationException("value must be a bool");

            if ((bool)value) {
                GuidFormats guidFormat;
                if (!Enum.TryParse<GuidFormats>(parameter.ToString(), out guidFormat))
                    throw new InvalidOperationException("parameter must parse to a GuidFormats");
                return guidFormat;
            }
            return null;
        }

        #endregion
    }
}
