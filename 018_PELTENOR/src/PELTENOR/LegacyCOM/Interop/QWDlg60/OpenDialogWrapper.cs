/*
 * Shows an open-file dialog with a fixed caption and application title through a dialog object,
 * returning the chosen file name, or null when the user cancels or picks nothing. Each call clears
 * the dialog's file name before showing it. Dispose releases the object, and calls made after that
 * throw ObjectDisposedException.
 */
using System;
using QW.Logging;
using QwDlg60;
using System.Runtime.InteropServices;

namespace PELTENOR.LegacyCOM.Interop.QWDlg60
{
    public class OpenDialogWrapper : IDisposable
    {
        private OpenDialog _openDialog;
        private bool _disposed = false;

        public OpenDialogWrapper()
        {
            // No COM here: the QwDlg60 stand-in is made directly (CLSID 217766B6-639C-4869-A2B8-3A275CD2DBA3).
            _openDialog = new OpenDialog();
        }

        private void EnsureNotDisposed()
        {
            if (_disposed)
                throw new ObjectDisposedException("QWRepositoryWrapper is already disposed");
        }

        /// <summary>
        /// The default "" is not null, so it passes through as the initial path; only an explicit
        /// null falls back to Environment.CurrentDirectory.
        /// </summary>
        public string GetOpenFileName(string initialDirectory = "", bool allowMulti = true)
        {
            EnsureNotDisposed();

            _openDialog.WindowCaption = "Open Application";
            _openDialog.AppTitle = "Administrator";
            _openDialog.MultiSelect = allowMulti;

            // reset the fileName to empty so that the dialog allows multi-selection
            _openDialog.fileName = "";

            _openDialog.InitialPath = initialDirectory ?? Environment.CurrentDirectory;
            _openDialog.ShowOpen();
            // A cancel and an empty selection both yield null, so callers need only one null
            // check.
            if (!_openDialog.Cancel && !string.IsNullOrEmpty(_openDialog.fileName))
                return _openDialog.fileName;
            return null;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public void Dispose(bool disposing)
        {
            // The reference is cleared after release, so a second call finds nothing to release.
            if (_disposed)
                return;

            if (disposing)
            {
                // Dispose managed resources
                if (_openDialog != null)
                {
                    LegacyCOMUtils.SafeReleaseComObject(_openDialog, nameof(OpenDialog));
                    _openDialog = null;
                }
            }

            _disposed = true;
        }
    }
}
