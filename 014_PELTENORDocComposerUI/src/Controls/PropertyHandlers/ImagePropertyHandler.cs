/*
 * Imports an image, named by a path typed in a text box, into the application's folder. Each call
 * builds a new QWDocumentImageHandler from the box's current text and the application file name,
 * so the paths it uses follow any edits to the box. EnsureImageImported checks the source and the
 * target, then calls CopyImageToApplicationFolder. That method copies the file, and asks the user
 * what to do when a file already sits at the target. Dispose releases the text box reference that
 * every call relies on.
 */
using System;
using System.IO;
using System.Windows.Forms;


namespace PELTENOR.DocComposer.UI.Controls.PropertyHandlers;


public class ImagePropertyHandler : IDisposable
{
    private bool _disposed;
    private TextBox? _sourceTextBox;


    public const int IMAGE_BORDER_PADDING = 4;

    public string GetAbsoluteImagePath()
    {
        return CreateImageHandler().AbsoluteImagePath;
    }


    public ImagePropertyHandler(TextBox imagePathTextBox)
    {
        _sourceTextBox = imagePathTextBox ?? throw new ArgumentNullException(nameof(imagePathTextBox));
    }

    QWDocumentImageHandler CreateImageHandler()
    {
        return new QWDocumentImageHandler(_sourceTextBox!.Text, ComposerDialog.DocumentProperties.ApplicationFileName);
    }


    #region Dispose Pattern

    public void Dispose()
    {
        Dispose(true);
        GC.SuppressFinalize(this);
    }

    protected virtual void Dispose(bool disposing)
    {
        if (_disposed)
            return;

        if (disposing)
        {
            _sourceTextBox = null;
        }

        _disposed = true;
    }

    #endregion


    public Shared.OperationResult EnsureImageImported()
    {
        QWDocumentImageHandler image = CreateImageHandler();

        if (string.IsNullOrEmpty(image.AbsoluteImagePath)) return Shared.OperationResult.Ok(""); // No image to import, but not an error.

        string pathToImage = image.AbsoluteImagePath;
        if (string.IsNullOrEmpty(pathToImage)) return Shared.OperationResult.Ok(""); // No image to import, but not an error.

        // A path that is set but points at no file is an error, unlike an empty path.
        if (!File.Exists(pathToImage)) return Shared.OperationResult.Fail("File does not exist.");

        // An empty target path means there is nowhere to copy the image to.
        if (string.IsNullOrEmpty(image.ImageTargetPath)) return Shared.OperationResult.Fail("Application folder does not exist.");

        // The copy step builds its own handler again, so it reads the text box a second time.
        string importedPath = CopyImageToApplicationFolder();
        if (string.IsNullOrEmpty(importedPath)) return Shared.OperationResult.Fail("Image not imported to application folder.");

        return Shared.OperationResult.Ok(importedPath);
    }


    string CopyImageToApplicationFolder()
    {
        QWDocumentImageHandler image = CreateImageHandler();

        if (string.IsNullOrEmpty(image.AbsoluteImagePath) || !File.Exists(image.AbsoluteImagePath))
            return string.Empty;

        string importFilePath = image.ImageTargetPath;

        // When the source already is the target (compared ignoring case), nothing is copied and
        // only its file name is returned.
        if (importFilePath.Equals(image.AbsoluteImagePath, StringComparison.InvariantCultureIgnoreCase))
            return Path.GetFileName(importFilePath);

        bool overwrite = true;

        // Cancelling the dialog imports nothing. ResultCode 1 keeps the existing file without
        // copying. Code 2, and any code not listed, overwrites it. Code 3 copies under the name
        // from GetNewFileName.
        if (File.Exists(importFilePath))
        {
            using CopyDuplicateImageDialog dialogCopyDuplicates = new(importFilePath);
            if (dialogCopyDuplicates.ShowDialog(_sourceTextBox!.FindForm()) != DialogResult.OK)
                return string.Empty;

            switch (dialogCopyDuplicates.ResultCode)
            {
                case 1:
                    overwrite = false;
                    break;
                case 2:
                    break;
                case 3:// new reference name
                    // Swaps the file name part of the target path for the name the user entered.
                    importFilePath = importFilePath.Replace(
                            Path.GetFileName(importFilePath),
                            dialogCopyDuplicates.GetNewFileName()
                        );
                    break;
                default:
                    break;
            }
        }

        if (overwrite)
            File.Copy(image.AbsoluteImagePath, importFilePath, true);
        // Callers get the bare file name, not the full target path, even when no copy was made.
        return Path.GetFileName(importFilePath);
    }


}
