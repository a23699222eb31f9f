// Stands in for the QwDlg60 COM library (OpenDialog, the open-application dialog): a WinForms
// OpenFileDialog over application files. Several chosen files come back in fileName joined by "|".
using System.IO;
using System.Windows.Forms;

namespace QwDlg60
{
    public class OpenDialog
    {
        public string WindowCaption { get; set; } = "";
        public string AppTitle { get; set; } = "";
        public bool MultiSelect { get; set; }
        public string fileName { get; set; } = "";
        /// <summary>A folder, or a file whose folder the dialog opens in.</summary>
        public string InitialPath { get; set; } = "";
        public bool Cancel { get; private set; }

        public void ShowOpen()
        {
            using var dialog = new OpenFileDialog
            {
                Title = WindowCaption,
                Multiselect = MultiSelect,
                Filter = "Applications (*.QWT;*.QWT6)|*.QWT;*.QWT6|All files (*.*)|*.*",
                InitialDirectory = string.IsNullOrEmpty(InitialPath) || Directory.Exists(InitialPath) ? InitialPath : Path.GetDirectoryName(InitialPath),
                FileName = fileName,
            };
            Cancel = dialog.ShowDialog() != DialogResult.OK;
            fileName = Cancel ? "" : string.Join("|", dialog.FileNames);
        }
    }
}
