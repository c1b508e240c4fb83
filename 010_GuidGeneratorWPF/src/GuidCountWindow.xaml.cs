/*
 * Asks how many GUIDs to make in a modal dialog. The OK and Cancel buttons set DialogResult, and
 * App.GenerateMultipleGuids then reads the count straight from textBoxCount.Text.
 */
using System.Windows;
using Guids;

namespace GuidGeneratorWPF {
    public partial class GuidCountWindow : Window {
        public static readonly DependencyProperty GuidCountTextProperty = DependencyProperty.Register("GuidCountText", typeof(string), typeof(GuidCountWindow), new UIPropertyMetadata("2"));
        public static readonly DependencyProperty GuidCountProperty = DependencyProperty.Register("GuidCount", typeof(int), typeof(GuidCountWindow), new UIPropertyMetadata(0));

        /// <summary>
        /// The setter parses the text first, so a non-numeric value throws FormatException before
        /// either property changes. Bindings that set GuidCountText through the dependency property
        /// skip this setter and leave GuidCount unchanged.
        /// </summary>
        public string GuidCountText {
            get {
                return (string)GetValue(GuidCountTextProperty);
            }
            set {
                SetValue(GuidCountProperty, int.Parse(value));
                SetValue(GuidCountTextProperty, value);
            }
        }

        public int GuidCount {
            get {
                return (int)GetValue(GuidCountProperty);
            }
            set {
                SetValue(GuidCountProperty, value);
            }
        }

        public GuidCountWindow() {
            InitializeComponent();

            // Focusing and selecting the text lets the user type over the default value at once.
            this.textBoxCount.Focus();
            this.textBoxCount.SelectAll();
        }

        void ButtonOK_Click(object sender, RoutedEventArgs e) {
            this.DialogResult = true;
            this.Close();
        }

        void ButtonCancel_Click(object sender, RoutedEventArgs e) {
            this.DialogResult = false;
            this.Close();
            e.Handled = true;
        }
    }
}
