/*
 * Declares copy, cut and paste that carry styles along with content.
 */
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls.PropertyHandlers;

internal interface ICopyPasteHandler
{
    void CopyWithStyle();
    void CutWithStyle();
    void Paste(bool pasteContent, bool pasteStyles);
}
