/*
 * Validates that the input parses as an Int32, returning the parse exception's message as the
 * error text.
 */
namespace GuidGeneratorWPF {
    public class Int32ValidationRule : System.Windows.Controls.ValidationRule {
        public override System.Windows.Controls.ValidationResult Validate(object value, System.Globalization.CultureInfo cultureInfo) {
            // Null becomes empty text, which fails to parse; parsing uses the current culture
            // rather than cultureInfo.
            var text = (value ?? string.Empty).ToString();
            try {
                int.Parse(text);
            }
            catch (System.Exception e) {
                return new System.Windows.Controls.ValidationResult(false, e.Message);
            }
            return new System.Windows.Controls.ValidationResult(true, null);
        }
    }
}
