/*
 * Runs a GUID generator that stays in the tray: startup restores user settings, looks up the tray
 * icon from resources and registers two global hotkeys, Win-G and Win-H. Hotkey presses and tray
 * menu items both end in GenerateGuid or GenerateMultipleGuids, which format GUIDs from the saved
 * settings and copy them to the clipboard. The options and help windows are kept in fields and
 * reused while still loaded. Closing them does not end the app; the Exit menu item calls Shutdown,
 * and settings are saved on exit. StartWithWindows maps onto the per-user Run registry value.
 */
using System.Windows;
using System.Windows.Controls;
using Hardcodet.Wpf.TaskbarNotification;
using System.Windows.Threading;
using System.Reflection;
using System;
using Guids;

namespace GuidGeneratorWPF {
    public partial class App : Application {
        /// <summary>
        /// Set by the constructor so static code can reach this instance through Current, typed as
        /// App, without casting Application.Current.
        /// </summary>
        static App current;

        public App() {
            current = this;
        }

        new internal static App Current {
            get {
                return current;
            }
        }

        TaskbarIcon taskbarIcon;
        HotKey hotKeyCopyGuid;
        HotKey hotKeyCopyMultipleGuids;
        HelpWindow helpWindow;
        GuidGeneratorWindow mainWindow;

        public bool RegisteredCopyGuidHotKey { get; private set; }

        public bool RegisteredCopyMultipleGuidsHotKey { get; set; }

        void Application_Startup(object sender, StartupEventArgs e) {
            // With this mode, closing the options or help window does not end the app; it keeps
            // running until Shutdown is called from the Exit menu item.
            this.ShutdownMode = ShutdownMode.OnExplicitShutdown;

            // SettingsNeedUpgraded defaults to true, so a fresh user settings store triggers
            // Upgrade, which copies values from a previous settings version. Clearing the flag
            // stops this from running again once Save writes it on exit.
            if (GuidGeneratorWPF.Properties.Settings.Default.SettingsNeedUpgraded) {
                GuidGeneratorWPF.Properties.Settings.Default.Upgrade();
                GuidGeneratorWPF.Properties.Settings.Default.SettingsNeedUpgraded = false;
            }

            taskbarIcon = (TaskbarIcon)this.FindResource("taskbarIcon");

            // Collects registration failures; each failed hotkey appends a message, so a single
            // balloon tip reports both failures if both hotkeys fail.
            string problem = null;
            hotKeyCopyGuid = new HotKey();
            hotKeyCopyGuid.HotKeyPressed += new EventHandler(OnHotKeyCopyGuidPressed);
            try {
                // RegisterGlobalHotKey throws when either the atom or the hotkey registration
                // fails, which leaves RegisteredCopyGuidHotKey false.
                hotKeyCopyGuid.RegisterGlobalHotKey(System.Windows.Forms.Keys.G, HotKey.MOD_WIN);
                RegisteredCopyGuidHotKey = true;
            }
            catch (Exception ex) {
                problem = "Failed to register 'Generate GUID' hotkey (Win-G).";
            }

            // Global hotkeys for copying guids
            hotKeyCopyMultipleGuids = new HotKey();
            hotKeyCopyMultipleGuids.HotKeyPressed += new EventHandler(OnHotKeyCopyMultipleGuidsPressed);
            try {
                hotKeyCopyMultipleGuids.RegisterGlobalHotKey(System.Windows.Forms.Keys.H, HotKey.MOD_WIN);
                RegisteredCopyMultipleGuidsHotKey = true;
            }
            catch (Exception ex) {
                // The newline is added only when a first message already exists, so a lone Win-H
                // failure has no leading blank line.
                if (!string.IsNullOrEmpty(problem))
                    problem += Environment.NewLine;
                problem += "Failed to register 'Generate Multiple GUIDs' hotkey (Win-H).";
            }

            if (!string.IsNullOrEmpty(problem))
                taskbarIcon.ShowBalloonTip("GUID Generator", problem, BalloonIcon.Warning);
        }

        void Application_Exit(object sender, ExitEventArgs e) {
            GuidGeneratorWPF.Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Showing the exception in a message box and then marking it handled keeps the dispatcher
        /// running instead of letting the exception end the app.
        /// </summary>
        void Application_DispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e) {
            this.HandleException(e.Exception);
            e.Handled = true;
        }

        void OnHotKeyCopyGuidPressed(object sender, EventArgs e) {
            GenerateGuid();
        }

        void MenuItemOptions_Click(object sender, RoutedEventArgs e) {
            this.ShowOptionsWindow();
        }

        internal void ShowOptionsWindow() {
            // IsLoaded turns false once a window is closed, so a closed window is replaced with a
            // new one, while a window that is still open is only brought to the front.
            if (this.mainWindow != null && this.mainWindow.IsLoaded)
                this.mainWindow.Activate();
            else {
                this.mainWindow = new GuidGeneratorWindow();
                this.mainWindow.Show();
            }
        }

        void MenuItemHelp_Click(object sender, RoutedEventArgs e) {
            this.ShowHelpWindow();
        }


        /// <summary>
        /// Same reuse rule as ShowOptionsWindow, applied to the help window.
        /// </summary>
        internal void ShowHelpWindow() {
            if (this.helpWindow != null && this.helpWindow.IsLoaded)
                this.helpWindow.Activate();
            else {
                this.helpWindow = new HelpWindow();
                this.helpWindow.Show();
            }
        }

        void OnHotKeyCopyMultipleGuidsPressed(object sender, EventArgs e) {
            GenerateMultipleGuids();
        }

        void MenuItemExit_Click(object sender, RoutedEventArgs e) {
            this.Shutdown();
        }

        void MenuItemGenerateMultipleGuids_Click(object sender, RoutedEventArgs e) {
            GenerateMultipleGuids();
        }

        void MenuItemGenerateGuid_Click(object sender, RoutedEventArgs e) {
            GenerateGuid();
        }

        /// <summary>
        /// Reads format and case from the shared settings on every call, so a format picked in the
        /// options window applies to the next hotkey press. The result replaces the clipboard
        /// contents and is also returned for display.
        /// </summary>
        internal static string GenerateGuid() {
            var settings = GuidGeneratorWPF.Properties.Settings.Default;
            string guid = GuidGenerator.GenerateGuid(settings.GuidFormat, settings.UpperCase);
            Clipboard.SetText(guid);
            return guid;
        }

        internal static string GenerateMultipleGuids() {
            var guidCountWindow = new GuidCountWindow();
            // ShowDialog blocks until the dialog closes; Cancel sets DialogResult to false, and
            // the method then returns null without touching the clipboard.
            if (guidCountWindow.ShowDialog() == false)
                return null;

            var guidCountText = guidCountWindow.textBoxCount.Text;
            int count = 0;
            // For text that is not an integer, such as "abc", the user is told and the dialog is
            // shown again through a recursive call whose result is returned; each retry adds one
            // stack frame.
            if (!int.TryParse(guidCountText, out count)) {
                MessageBox.Show("Please enter a valid number.");
                return App.GenerateMultipleGuids();
            }

            var settings = GuidGeneratorWPF.Properties.Settings.Default;
            var guidFormat = settings.GuidFormat;
            var upperCase = settings.UpperCase;

            // The count goes to GuidGenerator exactly as parsed, including zero or negative
            // values, and the combined text it returns is copied as a whole.
            string guid = GuidGenerator.GenerateMultipleGuids(count, guidFormat, upperCase);
            Clipboard.SetText(guid);
            return guid;
        }

        internal void HandleException(Exception ex) {
            MessageBox.Show(ex.ToString(), "GUID Generator");
        }

        /// <summary>
        /// Reading this property also repairs the entry: if the Run value exists but names a
        /// different path (compared case-insensitively), it is rewritten to this assembly's
        /// location, so a moved executable still starts. The getter returns true whenever the value
        /// exists.
        /// </summary>
        public bool StartWithWindows {
            get {
                using (var runKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Run", false)) {
                    if (runKey != null) {
                        var value = runKey.GetValue("Guid Generator");
                        if (value != null) {
                            var location = Assembly.GetExecutingAssembly().Location;
                            if (string.Compare(value.ToString(), location, true) != 0)
                                using (var writeKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Run", true))
                                    writeKey.SetValue("Guid Generator", location);
                            return true;
                        }
                    }
                }
                return false;
            }
            set {
                using (var runKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Run", true)) {
                    if (value) {
                        runKey.SetValue("Guid Generator", Assembly.GetExecutingAssembly().Location);
                    }
                    else {
                        // DeleteValue is called with throwOnMissingValue set to false, so turning
                        // the option off when no entry exists does nothing.
                        runKey.DeleteValue("Guid Generator", false);
                    }
                }
            }
        }
    }
}
