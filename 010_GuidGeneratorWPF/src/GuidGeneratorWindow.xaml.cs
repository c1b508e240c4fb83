/*
 * Hosts GuidGeneratorControl as the options window, with its title bar hidden and its border
 * flattened; Escape closes it, and App opens a new one when asked later.
 */
using System.Windows;
using System.Windows.Input;

namespace GuidGeneratorWPF {
    public partial class GuidGeneratorWindow : Window {
        public GuidGeneratorWindow() {
            InitializeComponent();
            this.guidGeneratorControl.TitleBar.Visibility = Visibility.Collapsed;
            this.guidGeneratorControl.Border.BorderThickness = new Thickness(0);
            this.guidGeneratorControl.Border.CornerRadius = new CornerRadius(0);
        }

        void Window_KeyDown(object sender, KeyEventArgs e) {
            switch (e.Key) {
                case Key.Escape:
                    this.Close();
                    break;
            }
        }
    }
}
