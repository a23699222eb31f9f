using System;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI;

public partial class ActionsComposerAreaControl : ComposerAreaControl
{
    public ActionsComposerAreaControl()
    {
        InitializeComponent();

        // The designer places the buttons at X = 8, so they are re-centred once AreaControls has
        // its designed width. With a width of 198 and buttons of 157, X = (198 - 157) / 2 = 20;
        // integer division drops the odd pixel.
        CenterButtonsHorizontally();
    }

    /// <summary>
    /// Centers the buttons horizontally in the AreaControls control.
    /// </summary>
    private void CenterButtonsHorizontally()
    {
        // Under Mono the base control's auto scaling resizes it before this control's buttons exist.
        if (BtnAddText == null) return;
        // Calculate the X coordinate for centering, and set new location
        BtnAddImage.Location = new System.Drawing.Point((AreaControls.Width - BtnAddImage.Width) / 2, BtnAddImage.Location.Y);
        // If AreaControls is narrower than a button, X becomes negative and the button is clipped
        // on the left.
        BtnAddTable.Location = new System.Drawing.Point((AreaControls.Width - BtnAddTable.Width) / 2, BtnAddTable.Location.Y);
        BtnAddText.Location = new System.Drawing.Point((AreaControls.Width - BtnAddText.Width) / 2, BtnAddText.Location.Y);
    }

    /// <summary>
    /// Event handler for when the control is resized.
    /// </summary>
    protected override void OnResize(EventArgs e)
    {
        base.OnResize(e);
        // Re-centre on every resize so the X positions always follow the current AreaControls
        // width.
        CenterButtonsHorizontally();
    }

    /// <summary>
    /// Handle the Click event for the Add Text button.
    /// </summary>
    private void BtnAddText_Click(object sender, EventArgs e)
    {
        try
        {
            // Dialogs shown with ShowDialog are not disposed when they close, so the using block
            // disposes it. The result is ignored because the dialog adds the element itself.
            using (var dialog = new AddEditTextElementDialog())
            {
                _ = dialog.ShowDialog(this);
            }
        }
        catch (System.Exception exception)
        {
            // Exceptions from creating or showing the dialog are reported to the user instead of
            // escaping the click handler.
            _ = MessageBox.Show("Error adding text element." + Environment.NewLine + Environment.NewLine + exception.Message, "Add Text Element", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }

    /// <summary>
    /// Handle the Click event for the Add Image button.
    /// </summary>
    private void BtnAddImage_Click(object sender, EventArgs e)
    {
        try
        {
            using (var dialog = new AddEditImageElementDialog())
            {
                _ = dialog.ShowDialog(this);
            }
        }
        catch (System.Exception exception)
        {
            _ = MessageBox.Show("Error adding an image." + Environment.NewLine + Environment.NewLine + exception.Message, "Add Image Element", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }

    /// <summary>
    /// Handle the Click event for the Add Table button.
    /// </summary>
    private void BtnAddTable_Click(object sender, EventArgs e)
    {
        try
        {
            using (var dialog = new AddEditTableElementDialog())
            {
                _ = dialog.ShowDialog(this);
            }
        }
        catch (System.Exception exception)
        {
            _ = MessageBox.Show("Error adding a table." + Environment.NewLine + Environment.NewLine + exception.Message, "Add Table Element", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }
}
