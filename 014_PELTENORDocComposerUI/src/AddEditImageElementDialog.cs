using Syncfusion.WinForms.Controls;
using PELTENOR.DocComposer;
using PELTENOR.UI.WinForms.Infrastructure;
using System;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI;

public partial class AddEditImageElementDialog : SfForm
{
    private readonly ImageDocumentElement _element;

    /// <summary>
    /// Runs once, before the first dialog of this type is created.
    /// </summary>
    static AddEditImageElementDialog()
    {
        ModuleInitializer.Initialize();
    }

    /// <summary>
    /// 
    /// Edit and existing element from the document.
    /// 
    /// </summary>
    public AddEditImageElementDialog(ImageDocumentElement element)
    {
        InitializeComponent();
        ModuleInitializer.SetFormRuntimeStyle(this);

        _element = element;
        // The properties panel works on the element passed in. Edit mode has no add step, only
        // Close.
        ElementProperties.Element = _element;

        Text = "Edit Image";

        // The element already belongs to the document, so the add button is hidden and left out of
        // the tab order.
        ButtonAddText.TabStop = false; // Don't tab to this button
        ButtonAddText.Visible = false;

        ButtonCancel.Text = "Close";
    }

    /// <summary>
    /// 
    /// Adding a new image element, so create it.
    /// 
    /// </summary>
    public AddEditImageElementDialog()
    {
        InitializeComponent();

        // The new element gets a unique name with the "Image" prefix, but it is not in the
        // document until the add button is clicked.
        _element = new ImageDocumentElement
        {
            Name = ComposerDialog.DocumentController.NewUniqueElementName("Image")
        };

        ElementProperties.Element = _element;
    }

    /// <summary>
    /// 
    /// Event fired if the add element button has been clicked, so add the new element to the document.
    /// 
    /// </summary>
    private void ButtonAddText_Click(object sender, EventArgs e)
    {
        // Only reachable when adding, since edit mode hides this button.
        ComposerDialog.DocumentController.AddElementToCurrentSection(_element);

        _element.IsActive = true;
        Close();
    }

    /// <summary>
    /// 
    /// Event fired if the cancel button has been clicked.
    /// 
    /// </summary>
    private void ButtonCancel_Click(object sender, EventArgs e)
    {
        Close();
    }

    private void AddEditImageElementDialog_Load(object sender, EventArgs e)
    {
        ElementProperties.SetFocus();
    }
}
