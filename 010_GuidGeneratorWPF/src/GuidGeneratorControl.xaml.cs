/*
 * Shows the current GUID with buttons to regenerate, make several and copy, and binds its controls
 * to the shared settings. Every generation goes through App, which also copies the result to the
 * clipboard, so the text box and the clipboard stay in step.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Guids;

namespace GuidGeneratorWPF {
    public partial class GuidGeneratorControl : UserControl {
        public static readonly DependencyProperty ShowHeaderProperty = DependencyProperty.Register("ShowHeader", typeof(bool), typeof(GuidGeneratorControl), new UIPropertyMetadata(true));

        public GuidGeneratorControl() {
            InitializeComponent();
            // Bindings in the control resolve against Settings.Default, except the
            // start-with-Windows checkbox, which gets the App instance as its context instead.
            DataContext = Properties.Settings.Default;
            checkBoxStartWithWindows.DataContext = App.Current;
            // Creating the control generates a GUID, which also replaces the clipboard contents.
            GenerateGuid();
        }

        /// <summary>
        /// The CLR property name differs from the registered name ShowHeader. Only this setter
        /// updates TitleBar, so setting the dependency property directly does not change
        /// visibility.
        /// </summary>
        public bool ShowTitleBar {
            get {
                return (bool)GetValue(ShowHeaderProperty);
            }
            set {
                SetValue(ShowHeaderProperty, value);
                TitleBar.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        void OnButtonGenerateGuid_Click(object sender, RoutedEventArgs e) {
            GenerateGuid();
        }

        void OnButtonGenerateMultipleGuids_Click(object sender, RoutedEventArgs e) {
            // App.GenerateMultipleGuids returns null when the dialog is cancelled, and that value
            // is assigned to the text box as is.
            var guids = App.GenerateMultipleGuids();
            textBoxCurrent.Text = guids;
            buttonCopy.IsEnabled = true;
        }

        void OnButtonCopy_Click(object sender, RoutedEventArgs e) {
            Clipboard.SetText(textBoxCurrent.Text);
        }

        void OnRadioButtonGuidFormat_Click(object sender, RoutedEventArgs e) {
            var radioButton = sender as RadioButton;
            if (radioButton == null)
                return;

            // Each radio button's Tag holds a GuidFormats member name; buttons without a tag that
            // parses are ignored.
            var tag = radioButton.Tag as string;
            if (tag == null)
                return;

            GuidFormats guidFormat;
            if (!Enum.TryParse<GuidFormats>(tag, out guidFormat))
                return;

            Properties.Settings.Default.GuidFormat = guidFormat;
            GenerateGuid();
        }

        void GenerateGuid() {
            string guid = App.GenerateGuid();
            textBoxCurrent.Text = guid;
            buttonCopy.IsEnabled = true;
        }

        void OnCheckBoxUpperCase_Checked(object sender, RoutedEventArgs e) {
            // The current text is re-cased instead of generating a new GUID, and the clipboard is
            // updated to match.
            textBoxCurrent.Text = textBoxCurrent.Text.ToUpper();
            Clipboard.SetText(textBoxCurrent.Text);
        }

        void OnCheckBoxUpperCase_Unchecked(object sender, RoutedEventArgs e) {
            textBoxCurrent.Text = textBoxCurrent.Text.ToLower();
            Clipboard.SetText(textBoxCurrent.Text);
        }
    }
}
