/*
 * Hosts HelpControl as a borderless window page and closes when Escape is pressed.
 */
using System.Windows;
using System.Windows.Input;

namespace GuidGeneratorWPF
{
    public partial class HelpWindow : Window
    {
        public HelpWindow()
        {
            this.InitializeComponent();
            // The window supplies its own title, so the control's title bar, border and rounded
            // corners are cleared.
            this.helpControl.TitleBar.Visibility = System.Windows.Visibility.Collapsed;
            this.helpControl.Border.BorderThickness = new Thickness(0);
            this.helpControl.Border.CornerRadius = new CornerRadius(0);
        }

        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Escape:
                    this.Close();
                    break;
            }
        }
    }
}
