/*
 * Exposes ShowOptionsWindow as an always-enabled command; executing it brings the open options
 * window forward or opens a new one.
 */
using System.Windows.Input;
using System;

namespace GuidGeneratorWPF {
    public class ShowOptionsWindowCommand : ICommand {
        #region ICommand Members

        public bool CanExecute(object parameter) {
            return true;
        }

        public event EventHandler CanExecuteChanged;

        public void Execute(object parameter) {
            App.Current.ShowOptionsWindow();
        }

        #endregion
    }
}
