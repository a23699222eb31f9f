using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    public static class Extensions
    {
        private const int EM_SETCUEBANNER = 0x1501;

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wp, string lp);

        [DllImport("kernel32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr GetModuleHandle(string lpModuleName);

        [DllImport("kernel32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern int GetModuleFileName(IntPtr hModule, StringBuilder lpFilename, int nSize);

        /// <summary>
        /// Sets the watermark/cue text. Falls back to an overlay Label if cue banner APIs are unavailable
        /// (e.g., ComCtl v5, multiline, or password-masked TextBox).
        /// </summary>
        public static void SetWatermark(this TextBox textBox, string watermarkText)
        {
            if (textBox == null) throw new ArgumentNullException(nameof(textBox));

            // Multiline/password/masked cases: Use the overlay label fallback
            if (!IsComctl6Active() || textBox.Multiline || textBox.UseSystemPasswordChar || textBox.PasswordChar != '\0')
            {
                ApplyOverlayFallbackForWatermark(textBox, watermarkText);
                return;
            }

            void Apply()
            {
                // Show the banner even if the control is focused
                SendMessage(textBox.Handle, EM_SETCUEBANNER, (IntPtr)1, watermarkText ?? string.Empty);
            }

            // Apply immediately if handle exists, again on handle creation, and on dispose to deregister
            if (textBox.IsHandleCreated) Apply();
            // Removing before adding is meant to keep repeated calls from stacking handlers.
            // Re-sending on HandleCreated restores the banner after the handle is recreated.
            textBox.HandleCreated -= HandleCreatedHandler;
            textBox.HandleCreated += HandleCreatedHandler;
            textBox.Disposed -= DisposedHandler;
            textBox.Disposed += DisposedHandler;

            void HandleCreatedHandler(object sender, EventArgs e) => Apply();
            void DisposedHandler(object sender, EventArgs e)
            {
                textBox.HandleCreated -= HandleCreatedHandler;
                textBox.Disposed -= DisposedHandler;
            }
        }

        private static void ApplyOverlayFallbackForWatermark(TextBox textBox, string watermark)
        {
            // Creates a WatermarkOverlay bound to the TextBox
            WatermarkOverlay.Attach(textBox, watermark ?? string.Empty, padLeft: 3);
        }

        public static bool IsComctl6Active()
        {
            var hMod = GetModuleHandle("comctl32.dll");
            // comctl32 not loaded into the process counts as not version 6.
            if (hMod == IntPtr.Zero) return false;

            // 260 characters is the classic MAX_PATH buffer for the module path.
            var sb = new StringBuilder(260);
            if (GetModuleFileName(hMod, sb, sb.Capacity) > 0)
            {
                try
                {
                    var verInfo = FileVersionInfo.GetVersionInfo(sb.ToString());
                    var ver = new Version(verInfo.FileMajorPart, verInfo.FileMinorPart, verInfo.FileBuildPart, verInfo.FilePrivatePart);
                    // Any failure to read the file version also counts as not version 6, which
                    // selects the overlay.
                    return ver.Major >= 6;
                }
                catch
                {
                    return false;
                }
            }
            return false;
        }

        #region Threading & Invoke

        /// <summary>
        /// Marshals a UI update onto the control's thread if needed.
        /// Will queue the call once the handle is created, even if Invoke/BeginInvoke is called earlier.
        /// </summary>
        /// <param name="ctl">Control to marshal on</param>
        /// <param name="uiAction">The action to run on the UI thread</param>
        /// <param name="forceInvoke">If true, always Invoke/BeginInvoke even if already on owner thread</param>
        public static void SafeInvoke(this Control ctl, Action uiAction, bool forceInvoke = false)
        {
            // Calls on a disposed control are dropped silently.
            if (ctl.IsDisposed)
                return;

            if (!ctl.IsHandleCreated) // Try to resolve interim handle / Invoke issues
            {
                // The handler removes itself, so the action runs once on the first HandleCreated.
                // If the handle is never created, the action never runs.
                EventHandler handler = null;
                handler = (sender, e) =>
                {
                    ctl.HandleCreated -= handler;
                    Invoke(ctl, uiAction, forceInvoke);
                };
                ctl.HandleCreated += handler;
            }
            else
            {
                Invoke(ctl, uiAction, forceInvoke);
            }
        }

        private static void Invoke(Control ctl, Action uiAction, bool forceInvoke)
        {
            // BeginInvoke is asynchronous, so the caller does not wait. Without forceInvoke on the
            // owner thread, the action runs synchronously.
            if (ctl.InvokeRequired || forceInvoke)
                ctl.BeginInvoke((MethodInvoker)uiAction.Invoke);
            else
                uiAction();
        }
        #endregion

        /// <summary>
        /// CR+LF, lone CR and lone LF each become one Environment.NewLine. Example: "a\rb\nc\r\nd"
        /// turns into four lines. Null and empty input come back unchanged.
        /// </summary>
        public static string NormalizeNewLines(this string text)
        {
            if (string.IsNullOrEmpty(text)) return text;

            var stringBuilder = new StringBuilder(text.Length);
            for (var i = 0; i < text.Length; i++)
            {
                var textChar = text[i];
                if (textChar == '\r')
                {
                    if (i + 1 < text.Length && text[i + 1] == '\n')
                    {
                        stringBuilder.Append(Environment.NewLine);
                        i++;
                    }
                    else
                    {
                        stringBuilder.Append(Environment.NewLine);
                    }
                }
                else if (textChar == '\n')
                {
                    stringBuilder.Append(Environment.NewLine);
                }
                else
                {
                    stringBuilder.Append(textChar);
                }
            }

            return stringBuilder.ToString();
        }
    }
}
