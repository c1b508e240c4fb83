/*
 * Receives system-wide hotkeys through a hidden Windows Forms window. The constructor forces a
 * window handle, RegisterGlobalHotKey gets an id from a global atom and binds the key to that
 * handle, and WndProc turns each WM_HOTKEY message into the HotKeyPressed event. Registration
 * needs Handle, so it must come after construction; UnregisterGlobalHotKey releases both the
 * hotkey and the atom.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Threading;

namespace GuidGeneratorWPF {
    public class HotKey : Form {
        /// <summary>
        /// Win32 modifier flags; they can be combined with bitwise OR, for example MOD_CONTROL |
        /// MOD_SHIFT for Ctrl+Shift.
        /// </summary>
        public const int MOD_ALT = 0x0001;
        public const int MOD_CONTROL = 0x0002;
        public const int MOD_SHIFT = 0x0004;
        public const int MOD_WIN = 0x0008;
        private const uint WM_HOTKEY = 0x0312;

        public event EventHandler HotKeyPressed;

        public HotKey() {
            this.Visible = false;   // Hide form window.
            this.CreateHandle();    // Create the handle for the window.
        }
        /// <summary>
        /// Exceptions thrown by subscribers are caught and dropped here, so they never leave
        /// WndProc.
        /// </summary>
        protected virtual void OnHotKeyPressed(object sender, EventArgs e) {
            try {
                // if someone subscribed then raise the event
                if (HotKeyPressed != null) {
                    HotKeyPressed(sender, e);
                }
            }
            catch (Exception) {
                // do nothing
            }
        }

        [DllImport("kernel32", SetLastError = true)]
        private static extern short GlobalAddAtom(string lpString);

        [DllImport("kernel32", SetLastError = true)]
        private static extern short GlobalDeleteAtom(short nAtom);

        [DllImport("user32", SetLastError = true)]
        private static extern int RegisterHotKey(IntPtr hwnd, int id, int fsModifiers, int vk);

        [DllImport("user32", SetLastError = true)]
        private static extern int UnregisterHotKey(IntPtr hwnd, int id);

        /// <summary>
        /// Zero means no hotkey is registered; UnregisterGlobalHotKey relies on this to skip the
        /// release.
        /// </summary>
        short _hotkeyID = 0;

        public void RegisterGlobalHotKey(Keys hotkey, int modifiers) {
            try {
                // The name is the managed thread id as eight hex digits plus a suffix, for example
                // "00000001HotKey" for thread 1, so instances created on the same thread build the
                // same name.
                string hotkeyAtomName = Thread.CurrentThread.ManagedThreadId.ToString("X8") + "HotKey";
                _hotkeyID = GlobalAddAtom(hotkeyAtomName);
                if (_hotkeyID == 0) {
                    // Identifier already in use?
                    throw new Exception("Unable to generate unique hotkey ID. Error code: " + Marshal.GetLastWin32Error().ToString());
                }
                // Register our hotkey.
                if (RegisterHotKey(this.Handle, _hotkeyID, modifiers, (int)hotkey) == 0) {
                    // Is the hotkey already taken?
                    throw new Exception("Unable to register hotkey. Error code: " + Marshal.GetLastWin32Error().ToString());
                }
            }
            catch (Exception) {
                // Releases whatever part succeeded, such as the atom when RegisterHotKey fails,
                // before the exception reaches the caller.
                this.UnregisterGlobalHotKey();
                throw;
            }
        }

        public void UnregisterGlobalHotKey() {
            if (_hotkeyID != 0) {
                UnregisterHotKey(this.Handle, _hotkeyID);
                GlobalDeleteAtom(_hotkeyID);
                _hotkeyID = 0;
            }
        }
        protected override void WndProc(ref Message m) {
            // The base handler runs first so normal form messages are processed. Only WM_HOTKEY
            // raises the event, and the code does not check which hotkey fired because each
            // instance registers one.
            base.WndProc(ref m);

            //check if we got a hot key pressed.
            if (m.Msg == WM_HOTKEY) {
                OnHotKeyPressed(this, EventArgs.Empty);
            }
        }
    }
}
