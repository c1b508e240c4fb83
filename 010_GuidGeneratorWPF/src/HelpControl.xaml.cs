/*
 * A reusable help panel whose title bar can be shown or hidden, and which, once loaded, drops the
 * help entries for copy hot keys that the running App reports as not registered.
 */
using System.Windows;
using System.Windows.Controls;

namespace GuidGeneratorWPF
{
    public partial class HelpControl : UserControl
    {
        /// <summary>
        /// Defaults to true, so the header shows unless a caller turns it off.
        /// </summary>
        public static readonly DependencyProperty ShowHeaderProperty =
            DependencyProperty.Register("ShowHeader", typeof(bool), typeof(HelpControl),
                                        new UIPropertyMetadata(true));

        public HelpControl()
        {
            this.InitializeComponent();
        }

        public bool ShowTitleBar
        {
            get { return (bool)this.GetValue(ShowHeaderProperty); }
            set
            {
                this.SetValue(ShowHeaderProperty, value);
                // Besides storing the value, the setter shows or collapses TitleBar to match.
                this.TitleBar.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Remove help entries for hot keys that were not registered
        /// </summary>
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            if (App.Current != null)
            {
                // The Contains check makes a repeated Loaded event harmless once the entry has
                // already been removed.
                if (!App.Current.RegisteredCopyGuidHotKey && this.listGuid.ListItems.Contains(this.listItemGuid))
                {
                    this.listGuid.ListItems.Remove(this.listItemGuid);
                }
                if (!App.Current.RegisteredCopyMultipleGuidsHotKey && this.list.ListItems.Contains(this.listItemGuids))
                {
                    this.list.ListItems.Remove(this.listItemGuids);
                }
            }
        }
    }
}
