/*
 * Exposes App.GenerateGuid as an always-enabled command; executing it formats a new GUID and
 * copies it to the clipboard.
 */
using System.Windows.Input;
using System;

namespace GuidGeneratorWPF {
    class GenerateGuidCommand : ICommand {
        #region ICommand Members

        public bool CanExecute(object parameter) {
            return true;
        }

        public event EventHandler CanExecuteChanged;

        public void Execute(object parameter) {
            App.GenerateGuid();
        }

        #endregion
    }
}
