using PELTENOR.UI.WinForms.Controls;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    partial class SingleVariableDataEntryDialog
    {
        /// <summary>
        ///  Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel panelInput;
        private System.Windows.Forms.Panel panelVarInfo;
        private System.Windows.Forms.Label lblVariableName;
        private System.Windows.Forms.TableLayoutPanel varInfoLimitsLayout;
        private System.Windows.Forms.Label lblMaximum;
        private System.Windows.Forms.Label lblUSL;
        private System.Windows.Forms.Label lblUCL;
        private System.Windows.Forms.Label lblUWL;
        private System.Windows.Forms.Label lblTGT;
        private System.Windows.Forms.Label lblLWL;
        private System.Windows.Forms.Label lblLCL;
        private System.Windows.Forms.Label lblLSL;
        private System.Windows.Forms.Label lblMinimum;
        private System.Windows.Forms.Label lblMinimumValue;
        private System.Windows.Forms.Label lblLSLValue;
        private System.Windows.Forms.Label lblLCLValue;
        private System.Windows.Forms.Label lblLWLValue;
        private System.Windows.Forms.Label lblTGTValue;
        private System.Windows.Forms.Label lblUWLValue;
        private System.Windows.Forms.Label lblUCLValue;
        private System.Windows.Forms.Label lblUSLValue;
        private System.Windows.Forms.Label lblMaximumValue;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.Panel panelTextInput;
        private System.Windows.Forms.Panel panelFileNameInput;
        private System.Windows.Forms.Panel panelCheckBoxInput;
        private System.Windows.Forms.Panel panelPopupInput;
        private System.Windows.Forms.Panel panelNumericInput;
        private System.Windows.Forms.TextBox inputText;
        private System.Windows.Forms.Label lblTextInputSize;
        private System.Windows.Forms.OpenFileDialog inputFileChooserDialog;
        private System.Windows.Forms.Label lblFileNameInputSize;
        private System.Windows.Forms.Button BtnFileChooser;
        private System.Windows.Forms.TextBox inputTextFileName;
        private System.Windows.Forms.Panel panelMaskedTextInput;
        private System.Windows.Forms.MaskedTextBox inputMaskedText;
        private System.Windows.Forms.Label lblMaskedTextInputSize;
        private System.Windows.Forms.Panel panelButtons;
        private System.Windows.Forms.Panel panelButtonHelp;
        private System.Windows.Forms.Button BtnHelp;
        private System.Windows.Forms.Panel panelButtonSave;
        private System.Windows.Forms.Button BtnSave;
        private System.Windows.Forms.Panel panelButtonCancel;
        private System.Windows.Forms.Button BtnCancel;
        private SmartNumericUpDown inputNumeric;

        private System.Windows.Forms.TableLayoutPanel varInfoNumericLayout;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label lblMaxNumeric;
        private System.Windows.Forms.Label lblMinNumeric;
        private System.Windows.Forms.TextBox inputPopupFilter;
        private System.Windows.Forms.TreeView treePopup;
        private System.Windows.Forms.TextBox inputLargeText;
        private System.Windows.Forms.Label lblMaskedTextFormat;
        private System.Windows.Forms.Button BtnOpenFile;
        private System.Windows.Forms.PictureBox pbUSL;
        private System.Windows.Forms.PictureBox pbUCL;
        private System.Windows.Forms.PictureBox pbUWL;
        private System.Windows.Forms.PictureBox pbTGT;
        private System.Windows.Forms.PictureBox pbLWL;
        private System.Windows.Forms.PictureBox pbLCL;
        private System.Windows.Forms.PictureBox pbLSL;
        private System.Windows.Forms.Panel panelAverageInput;
        private System.Windows.Forms.Panel panelAverage;
        private System.Windows.Forms.FlowLayoutPanel flowPanelNumericInput;
        private System.Windows.Forms.TextBox outputAverage;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ImageList images;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Panel panelProtectedField;
        private System.Windows.Forms.Button BtnOverrideProtected;
        private System.Windows.Forms.Label lblProtectedMessage;
        private System.Windows.Forms.Panel panelReadOnly;
        private System.Windows.Forms.Label labelVariableCannotBeEdited;
        private System.Windows.Forms.Panel panelMeta;
        private System.Windows.Forms.Button BtnReadInput;
        private System.Windows.Forms.TextBox inputNumericExtraInfo;
        private System.Windows.Forms.Panel panelPadding;
        private System.Windows.Forms.RadioButton RadioTrue;
        private System.Windows.Forms.RadioButton RadioFalse;

        private System.Windows.Forms.Button BtnFormat2;
        private System.Windows.Forms.Button BtnFormat1;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Button BtnFormat3;
        private System.Windows.Forms.Label lblFormatInvalidValue;
        private System.Windows.Forms.TextBox inputPopup99;
        private System.Windows.Forms.Panel panelPopupFilter;
        private System.Windows.Forms.TableLayoutPanel TlpReadFromButtons;
        private System.Windows.Forms.Button BtnFillFromPrevious;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        ///  Required method for Designer support - do not modify
        ///  the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        { 
            this.components = new System.ComponentModel.Container();
            var resources = new global::System.ComponentModel.ComponentResourceManager(typeof(SingleVariableDataEntryDialog));
            this.panelInput = new System.Windows.Forms.Panel();
            this.panelMeta = new System.Windows.Forms.Panel();
            this.TlpReadFromButtons = new System.Windows.Forms.TableLayoutPanel();
            this.BtnFillFromPrevious = new System.Windows.Forms.Button();
            this.BtnReadInput = new System.Windows.Forms.Button();
            this.panelAverageInput = new System.Windows.Forms.Panel();
            this.panelAverage = new System.Windows.Forms.Panel();
            this.label3 = new System.Windows.Forms.Label();
            this.outputAverage = new System.Windows.Forms.TextBox();
            this.flowPanelNumericInput = new System.Windows.Forms.FlowLayoutPanel();
            this.panelMaskedTextInput = new System.Windows.Forms.Panel();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.BtnFormat1 = new System.Windows.Forms.Button();
            this.BtnFormat2 = new System.Windows.Forms.Button();
            this.BtnFormat3 = new System.Windows.Forms.Button();
            this.lblMaskedTextInputSize = new System.Windows.Forms.Label();
            this.inputMaskedText = new System.Windows.Forms.MaskedTextBox();
            this.lblFormatInvalidValue = new System.Windows.Forms.Label();
            this.lblMaskedTextFormat = new System.Windows.Forms.Label();
            this.panelFileNameInput = new System.Windows.Forms.Panel();
            this.BtnOpenFile = new System.Windows.Forms.Button();
            this.lblFileNameInputSize = new System.Windows.Forms.Label();
            this.BtnFileChooser = new System.Windows.Forms.Button();
            this.inputTextFileName = new System.Windows.Forms.TextBox();
            this.panelCheckBoxInput = new System.Windows.Forms.Panel();
            this.RadioFalse = new System.Windows.Forms.RadioButton();
            this.RadioTrue = new System.Windows.Forms.RadioButton();
            this.panelPopupInput = new System.Windows.Forms.Panel();
            this.treePopup = new System.Windows.Forms.TreeView();
            this.panelPopupFilter = new System.Windows.Forms.Panel();
            this.label4 = new System.Windows.Forms.Label();
            this.images = new System.Windows.Forms.ImageList(this.components);
            this.inputPopupFilter = new System.Windows.Forms.TextBox();
            this.inputPopup99 = new System.Windows.Forms.TextBox();
            this.panelNumericInput = new System.Windows.Forms.Panel();
            this.inputNumeric = new PELTENOR.UI.WinForms.Controls.SmartNumericUpDown();
            this.inputNumericExtraInfo = new System.Windows.Forms.TextBox();
            this.panelTextInput = new System.Windows.Forms.Panel();
            this.lblTextInputSize = new System.Windows.Forms.Label();
            this.inputLargeText = new System.Windows.Forms.TextBox();
            this.inputText = new System.Windows.Forms.TextBox();
            this.panelPadding = new System.Windows.Forms.Panel();
            this.panelProtectedField = new System.Windows.Forms.Panel();
            this.BtnOverrideProtected = new System.Windows.Forms.Button();
            this.lblProtectedMessage = new System.Windows.Forms.Label();
            this.panelReadOnly = new System.Windows.Forms.Panel();
            this.labelVariableCannotBeEdited = new System.Windows.Forms.Label();
            this.lblVariableName = new System.Windows.Forms.Label();
            this.panelVarInfo = new System.Windows.Forms.Panel();
            this.varInfoNumericLayout = new System.Windows.Forms.TableLayoutPanel();
            this.label1 = new System.Windows.Forms.Label();
            this.lblMaxNumeric = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.lblMinNumeric = new System.Windows.Forms.Label();
            this.varInfoLimitsLayout = new System.Windows.Forms.TableLayoutPanel();
            this.lblMinimum = new System.Windows.Forms.Label();
            this.lblMaximum = new System.Windows.Forms.Label();
            this.lblMaximumValue = new System.Windows.Forms.Label();
            this.lblUSLValue = new System.Windows.Forms.Label();
            this.lblUCLValue = new System.Windows.Forms.Label();
            this.lblUWLValue = new System.Windows.Forms.Label();
            this.lblTGTValue = new System.Windows.Forms.Label();
            this.lblLWLValue = new System.Windows.Forms.Label();
            this.lblLCLValue = new System.Windows.Forms.Label();
            this.lblLSLValue = new System.Windows.Forms.Label();
            this.lblUSL = new System.Windows.Forms.Label();
            this.lblUCL = new System.Windows.Forms.Label();
            this.lblUWL = new System.Windows.Forms.Label();
            this.lblTGT = new System.Windows.Forms.Label();
            this.lblLWL = new System.Windows.Forms.Label();
            this.lblLCL = new System.Windows.Forms.Label();
            this.lblLSL = new System.Windows.Forms.Label();
            this.lblMinimumValue = new System.Windows.Forms.Label();
            this.pbUSL = new System.Windows.Forms.PictureBox();
            this.pbUCL = new System.Windows.Forms.PictureBox();
            this.pbUWL = new System.Windows.Forms.PictureBox();
            this.pbTGT = new System.Windows.Forms.PictureBox();
            this.pbLWL = new System.Windows.Forms.PictureBox();
            this.pbLCL = new System.Windows.Forms.PictureBox();
            this.pbLSL = new System.Windows.Forms.PictureBox();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.BtnHelp = new System.Windows.Forms.Button();
            this.inputFileChooserDialog = new System.Windows.Forms.OpenFileDialog();
            this.panelButtons = new System.Windows.Forms.Panel();
            this.panelButtonHelp = new System.Windows.Forms.Panel();
            this.panelButtonSave = new System.Windows.Forms.Panel();
            this.BtnSave = new System.Windows.Forms.Button();
            this.panelButtonCancel = new System.Windows.Forms.Panel();
            this.BtnCancel = new System.Windows.Forms.Button();
            this.panelInput.SuspendLayout();
            this.panelMeta.SuspendLayout();
            this.TlpReadFromButtons.SuspendLayout();
            this.panelAverageInput.SuspendLayout();
            this.panelAverage.SuspendLayout();
            this.panelMaskedTextInput.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            this.panelFileNameInput.SuspendLayout();
            this.panelCheckBoxInput.SuspendLayout();
            this.panelPopupInput.SuspendLayout();
            this.panelPopupFilter.SuspendLayout();
            this.panelNumericInput.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.inputNumeric)).BeginInit();
            this.panelTextInput.SuspendLayout();
            this.panelProtectedField.SuspendLayout();
            this.panelReadOnly.SuspendLayout();
            this.panelVarInfo.SuspendLayout();
            this.varInfoNumericLayout.SuspendLayout();
            this.varInfoLimitsLayout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbUSL)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbUCL)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbUWL)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbTGT)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLWL)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLCL)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLSL)).BeginInit();
            this.panelButtons.SuspendLayout();
            this.panelButtonHelp.SuspendLayout();
            this.panelButtonSave.SuspendLayout();
            this.panelButtonCancel.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelInput
            // 
            resources.ApplyResources(this.panelInput, "panelInput");
            this.panelInput.Controls.Add(this.panelMeta);
            this.panelInput.Controls.Add(this.panelAverageInput);
            this.panelInput.Controls.Add(this.panelMaskedTextInput);
            this.panelInput.Controls.Add(this.panelFileNameInput);
            this.panelInput.Controls.Add(this.panelCheckBoxInput);
            this.panelInput.Controls.Add(this.panelPopupInput);
            this.panelInput.Controls.Add(this.panelNumericInput);
            this.panelInput.Controls.Add(this.panelTextInput);
            this.panelInput.Controls.Add(this.panelPadding);
            this.panelInput.Controls.Add(this.panelProtectedField);
            this.panelInput.Controls.Add(this.panelReadOnly);
            this.panelInput.Controls.Add(this.lblVariableName);
            this.panelInput.Name = "panelInput";
            // 
            // panelMeta
            // 
            resources.ApplyResources(this.panelMeta, "panelMeta");
            this.panelMeta.Controls.Add(this.TlpReadFromButtons);
            this.panelMeta.Name = "panelMeta";
            // 
            // TlpReadFromButtons
            // 
            resources.ApplyResources(this.TlpReadFromButtons, "TlpReadFromButtons");
            this.TlpReadFromButtons.Controls.Add(this.BtnFillFromPrevious, 1, 0);
            this.TlpReadFromButtons.Controls.Add(this.BtnReadInput, 0, 0);
            this.TlpReadFromButtons.Name = "TlpReadFromButtons";
            // 
            // BtnFillFromPrevious
            // 
            resources.ApplyResources(this.BtnFillFromPrevious, "BtnFillFromPrevious");
            this.BtnFillFromPrevious.Name = "BtnFillFromPrevious";
            this.toolTip.SetToolTip(this.BtnFillFromPrevious, resources.GetString("BtnFillFromPrevious.ToolTip"));
            this.BtnFillFromPrevious.UseVisualStyleBackColor = true;
            this.BtnFillFromPrevious.Click += new System.EventHandler(this.BtnFillFromPrevious_Click);
            // 
            // BtnReadInput
            // 
            resources.ApplyResources(this.BtnReadInput, "BtnReadInput");
            this.BtnReadInput.Name = "BtnReadInput";
            this.toolTip.SetToolTip(this.BtnReadInput, resources.GetString("BtnReadInput.ToolTip"));
            this.BtnReadInput.UseVisualStyleBackColor = true;
            this.BtnReadInput.Click += new System.EventHandler(this.BtnReadInput_Click);
            // 
            // panelAverageInput
            // 
            resources.ApplyResources(this.panelAverageInput, "panelAverageInput");
            this.panelAverageInput.Controls.Add(this.panelAverage);
            this.panelAverageInput.Controls.Add(this.flowPanelNumericInput);
            this.panelAverageInput.Name = "panelAverageInput";
            // 
            // panelAverage
            // 
            this.panelAverage.Controls.Add(this.label3);
            this.panelAverage.Controls.Add(this.outputAverage);
            resources.ApplyResources(this.panelAverage, "panelAverage");
            this.panelAverage.Name = "panelAverage";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // outputAverage
            // 
            this.outputAverage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.outputAverage, "outputAverage");
            this.outputAverage.Name = "outputAverage";
            // 
            // flowPanelNumericInput
            // 
            resources.ApplyResources(this.flowPanelNumericInput, "flowPanelNumericInput");
            this.flowPanelNumericInput.Name = "flowPanelNumericInput";
            // 
            // panelMaskedTextInput
            // 
            resources.ApplyResources(this.panelMaskedTextInput, "panelMaskedTextInput");
            this.panelMaskedTextInput.Controls.Add(this.tableLayoutPanel1);
            this.panelMaskedTextInput.Controls.Add(this.inputMaskedText);
            this.panelMaskedTextInput.Controls.Add(this.lblFormatInvalidValue);
            this.panelMaskedTextInput.Controls.Add(this.lblMaskedTextFormat);
            this.panelMaskedTextInput.Name = "panelMaskedTextInput";
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel1, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.lblMaskedTextInputSize, 2, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // flowLayoutPanel1
            // 
            resources.ApplyResources(this.flowLayoutPanel1, "flowLayoutPanel1");
            this.flowLayoutPanel1.Controls.Add(this.BtnFormat1);
            this.flowLayoutPanel1.Controls.Add(this.BtnFormat2);
            this.flowLayoutPanel1.Controls.Add(this.BtnFormat3);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            // 
            // BtnFormat1
            // 
            resources.ApplyResources(this.BtnFormat1, "BtnFormat1");
            this.BtnFormat1.Name = "BtnFormat1";
            this.BtnFormat1.UseVisualStyleBackColor = true;
            // 
            // BtnFormat2
            // 
            resources.ApplyResources(this.BtnFormat2, "BtnFormat2");
            this.BtnFormat2.Name = "BtnFormat2";
            this.BtnFormat2.UseVisualStyleBackColor = true;
            // 
            // BtnFormat3
            // 
            resources.ApplyResources(this.BtnFormat3, "BtnFormat3");
            this.BtnFormat3.Name = "BtnFormat3";
            this.BtnFormat3.UseVisualStyleBackColor = true;
            // 
            // lblMaskedTextInputSize
            // 
            resources.ApplyResources(this.lblMaskedTextInputSize, "lblMaskedTextInputSize");
            this.lblMaskedTextInputSize.Name = "lblMaskedTextInputSize";
            // 
            // inputMaskedText
            // 
            this.inputMaskedText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.inputMaskedText, "inputMaskedText");
            this.inputMaskedText.Name = "inputMaskedText";
            // 
            // lblFormatInvalidValue
            // 
            this.lblFormatInvalidValue.BackColor = System.Drawing.SystemColors.Control;
            resources.ApplyResources(this.lblFormatInvalidValue, "lblFormatInvalidValue");
            this.lblFormatInvalidValue.ForeColor = System.Drawing.Color.Brown;
            this.lblFormatInvalidValue.Name = "lblFormatInvalidValue";
            // 
            // lblMaskedTextFormat
            // 
            resources.ApplyResources(this.lblMaskedTextFormat, "lblMaskedTextFormat");
            this.lblMaskedTextFormat.Name = "lblMaskedTextFormat";
            // 
            // panelFileNameInput
            // 
            resources.ApplyResources(this.panelFileNameInput, "panelFileNameInput");
            this.panelFileNameInput.Controls.Add(this.BtnOpenFile);
            this.panelFileNameInput.Controls.Add(this.lblFileNameInputSize);
            this.panelFileNameInput.Controls.Add(this.BtnFileChooser);
            this.panelFileNameInput.Controls.Add(this.inputTextFileName);
            this.panelFileNameInput.Name = "panelFileNameInput";
            // 
            // BtnOpenFile
            // 
            resources.ApplyResources(this.BtnOpenFile, "BtnOpenFile");
            this.BtnOpenFile.Name = "BtnOpenFile";
            this.BtnOpenFile.UseVisualStyleBackColor = true;
            // 
            // lblFileNameInputSize
            // 
            resources.ApplyResources(this.lblFileNameInputSize, "lblFileNameInputSize");
            this.lblFileNameInputSize.Name = "lblFileNameInputSize";
            // 
            // BtnFileChooser
            // 
            resources.ApplyResources(this.BtnFileChooser, "BtnFileChooser");
            this.BtnFileChooser.Name = "BtnFileChooser";
            this.BtnFileChooser.UseVisualStyleBackColor = true;
            // 
            // inputTextFileName
            // 
            this.inputTextFileName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.inputTextFileName, "inputTextFileName");
            this.inputTextFileName.Name = "inputTextFileName";
            // 
            // panelCheckBoxInput
            // 
            resources.ApplyResources(this.panelCheckBoxInput, "panelCheckBoxInput");
            this.panelCheckBoxInput.Controls.Add(this.RadioFalse);
            this.panelCheckBoxInput.Controls.Add(this.RadioTrue);
            this.panelCheckBoxInput.Name = "panelCheckBoxInput";
            // 
            // RadioFalse
            // 
            resources.ApplyResources(this.RadioFalse, "RadioFalse");
            this.RadioFalse.Name = "RadioFalse";
            this.RadioFalse.TabStop = true;
            this.RadioFalse.UseVisualStyleBackColor = true;
            // 
            // RadioTrue
            // 
            resources.ApplyResources(this.RadioTrue, "RadioTrue");
            this.RadioTrue.Name = "RadioTrue";
            this.RadioTrue.TabStop = true;
            this.RadioTrue.UseVisualStyleBackColor = true;
            // 
            // panelPopupInput
            // 
            resources.ApplyResources(this.panelPopupInput, "panelPopupInput");
            this.panelPopupInput.Controls.Add(this.treePopup);
            this.panelPopupInput.Controls.Add(this.panelPopupFilter);
            this.panelPopupInput.Controls.Add(this.inputPopup99);
            this.panelPopupInput.Name = "panelPopupInput";
            // 
            // treePopup
            // 
            this.treePopup.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.treePopup, "treePopup");
            this.treePopup.HideSelection = false;
            this.treePopup.Name = "treePopup";
            // 
            // panelPopupFilter
            // 
            this.panelPopupFilter.Controls.Add(this.label4);
            this.panelPopupFilter.Controls.Add(this.inputPopupFilter);
            resources.ApplyResources(this.panelPopupFilter, "panelPopupFilter");
            this.panelPopupFilter.Name = "panelPopupFilter";
            // 
            // label4
            // 
            this.label4.BackColor = System.Drawing.SystemColors.Window;
            this.label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.label4, "label4");
            this.label4.ImageList = this.images;
            this.label4.Name = "label4";
            // 
            // images
            // 
            this.images.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.images.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("images.ImageStream")));
            this.images.TransparentColor = System.Drawing.Color.Transparent;
            this.images.Images.SetKeyName(0, "filter.png");
            // 
            // inputPopupFilter
            // 
            this.inputPopupFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.inputPopupFilter, "inputPopupFilter");
            this.inputPopupFilter.Name = "inputPopupFilter";
            // 
            // inputPopup99
            // 
            this.inputPopup99.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.inputPopup99, "inputPopup99");
            this.inputPopup99.Name = "inputPopup99";
            // 
            // panelNumericInput
            // 
            resources.ApplyResources(this.panelNumericInput, "panelNumericInput");
            this.panelNumericInput.Controls.Add(this.inputNumeric);
            this.panelNumericInput.Controls.Add(this.inputNumericExtraInfo);
            this.panelNumericInput.Name = "panelNumericInput";
            // 
            // inputNumeric
            // 
            this.inputNumeric.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.inputNumeric, "inputNumeric");
            this.inputNumeric.Name = "inputNumeric";
            // 
            // inputNumericExtraInfo
            // 
            this.inputNumericExtraInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.inputNumericExtraInfo, "inputNumericExtraInfo");
            this.inputNumericExtraInfo.Name = "inputNumericExtraInfo";
            // 
            // panelTextInput
            // 
            resources.ApplyResources(this.panelTextInput, "panelTextInput");
            this.panelTextInput.Controls.Add(this.lblTextInputSize);
            this.panelTextInput.Controls.Add(this.inputLargeText);
            this.panelTextInput.Controls.Add(this.inputText);
            this.panelTextInput.Name = "panelTextInput";
            // 
            // lblTextInputSize
            // 
            resources.ApplyResources(this.lblTextInputSize, "lblTextInputSize");
            this.lblTextInputSize.Name = "lblTextInputSize";
            // 
            // inputLargeText
            // 
            this.inputLargeText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.inputLargeText, "inputLargeText");
            this.inputLargeText.Name = "inputLargeText";
            // 
            // inputText
            // 
            this.inputText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.inputText, "inputText");
            this.inputText.Name = "inputText";
            // 
            // panelPadding
            // 
            resources.ApplyResources(this.panelPadding, "panelPadding");
            this.panelPadding.Name = "panelPadding";
            // 
            // panelProtectedField
            // 
            resources.ApplyResources(this.panelProtectedField, "panelProtectedField");
            this.panelProtectedField.BackColor = System.Drawing.Color.Beige;
            this.panelProtectedField.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panelProtectedField.Controls.Add(this.BtnOverrideProtected);
            this.panelProtectedField.Controls.Add(this.lblProtectedMessage);
            this.panelProtectedField.Name = "panelProtectedField";
            // 
            // BtnOverrideProtected
            // 
            resources.ApplyResources(this.BtnOverrideProtected, "BtnOverrideProtected");
            this.BtnOverrideProtected.Name = "BtnOverrideProtected";
            this.BtnOverrideProtected.UseVisualStyleBackColor = false;
            this.BtnOverrideProtected.Click += new System.EventHandler(this.BtnOverrideProtected_Click);
            // 
            // lblProtectedMessage
            // 
            resources.ApplyResources(this.lblProtectedMessage, "lblProtectedMessage");
            this.lblProtectedMessage.ForeColor = System.Drawing.Color.Red;
            this.lblProtectedMessage.Name = "lblProtectedMessage";
            // 
            // panelReadOnly
            // 
            resources.ApplyResources(this.panelReadOnly, "panelReadOnly");
            this.panelReadOnly.BackColor = System.Drawing.Color.Beige;
            this.panelReadOnly.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panelReadOnly.Controls.Add(this.labelVariableCannotBeEdited);
            this.panelReadOnly.Name = "panelReadOnly";
            // 
            // labelVariableCannotBeEdited
            // 
            resources.ApplyResources(this.labelVariableCannotBeEdited, "labelVariableCannotBeEdited");
            this.labelVariableCannotBeEdited.ForeColor = System.Drawing.Color.Red;
            this.labelVariableCannotBeEdited.Name = "labelVariableCannotBeEdited";
            // 
            // lblVariableName
            // 
            this.lblVariableName.AutoEllipsis = true;
            resources.ApplyResources(this.lblVariableName, "lblVariableName");
            this.lblVariableName.Name = "lblVariableName";
            // 
            // panelVarInfo
            // 
            resources.ApplyResources(this.panelVarInfo, "panelVarInfo");
            this.panelVarInfo.Controls.Add(this.varInfoNumericLayout);
            this.panelVarInfo.Controls.Add(this.varInfoLimitsLayout);
            this.panelVarInfo.Name = "panelVarInfo";
            // 
            // varInfoNumericLayout
            // 
            resources.ApplyResources(this.varInfoNumericLayout, "varInfoNumericLayout");
            this.varInfoNumericLayout.Controls.Add(this.label1, 0, 0);
            this.varInfoNumericLayout.Controls.Add(this.lblMaxNumeric, 5, 0);
            this.varInfoNumericLayout.Controls.Add(this.label2, 4, 0);
            this.varInfoNumericLayout.Controls.Add(this.lblMinNumeric, 1, 0);
            this.varInfoNumericLayout.Name = "varInfoNumericLayout";
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // lblMaxNumeric
            // 
            this.lblMaxNumeric.BackColor = System.Drawing.Color.White;
            this.lblMaxNumeric.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblMaxNumeric, "lblMaxNumeric");
            this.lblMaxNumeric.Name = "lblMaxNumeric";
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // lblMinNumeric
            // 
            this.lblMinNumeric.BackColor = System.Drawing.Color.White;
            this.lblMinNumeric.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblMinNumeric, "lblMinNumeric");
            this.lblMinNumeric.Name = "lblMinNumeric";
            // 
            // varInfoLimitsLayout
            // 
            resources.ApplyResources(this.varInfoLimitsLayout, "varInfoLimitsLayout");
            this.varInfoLimitsLayout.Controls.Add(this.lblMinimum, 0, 0);
            this.varInfoLimitsLayout.Controls.Add(this.lblMaximum, 5, 0);
            this.varInfoLimitsLayout.Controls.Add(this.lblMaximumValue, 6, 0);
            this.varInfoLimitsLayout.Controls.Add(this.lblUSLValue, 4, 0);
            this.varInfoLimitsLayout.Controls.Add(this.lblUCLValue, 4, 1);
            this.varInfoLimitsLayout.Controls.Add(this.lblUWLValue, 4, 2);
            this.varInfoLimitsLayout.Controls.Add(this.lblTGTValue, 4, 3);
            this.varInfoLimitsLayout.Controls.Add(this.lblLWLValue, 4, 4);
            this.varInfoLimitsLayout.Controls.Add(this.lblLCLValue, 4, 5);
            this.varInfoLimitsLayout.Controls.Add(this.lblLSLValue, 4, 6);
            this.varInfoLimitsLayout.Controls.Add(this.lblUSL, 3, 0);
            this.varInfoLimitsLayout.Controls.Add(this.lblUCL, 3, 1);
            this.varInfoLimitsLayout.Controls.Add(this.lblUWL, 3, 2);
            this.varInfoLimitsLayout.Controls.Add(this.lblTGT, 3, 3);
            this.varInfoLimitsLayout.Controls.Add(this.lblLWL, 3, 4);
            this.varInfoLimitsLayout.Controls.Add(this.lblLCL, 3, 5);
            this.varInfoLimitsLayout.Controls.Add(this.lblLSL, 3, 6);
            this.varInfoLimitsLayout.Controls.Add(this.lblMinimumValue, 1, 0);
            this.varInfoLimitsLayout.Controls.Add(this.pbUSL, 2, 0);
            this.varInfoLimitsLayout.Controls.Add(this.pbUCL, 2, 1);
            this.varInfoLimitsLayout.Controls.Add(this.pbUWL, 2, 2);
            this.varInfoLimitsLayout.Controls.Add(this.pbTGT, 2, 3);
            this.varInfoLimitsLayout.Controls.Add(this.pbLWL, 2, 4);
            this.varInfoLimitsLayout.Controls.Add(this.pbLCL, 2, 5);
            this.varInfoLimitsLayout.Controls.Add(this.pbLSL, 2, 6);
            this.varInfoLimitsLayout.Name = "varInfoLimitsLayout";
            // 
            // lblMinimum
            // 
            this.lblMinimum.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblMinimum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblMinimum, "lblMinimum");
            this.lblMinimum.Name = "lblMinimum";
            // 
            // lblMaximum
            // 
            this.lblMaximum.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblMaximum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblMaximum, "lblMaximum");
            this.lblMaximum.Name = "lblMaximum";
            // 
            // lblMaximumValue
            // 
            this.lblMaximumValue.BackColor = System.Drawing.Color.White;
            this.lblMaximumValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblMaximumValue, "lblMaximumValue");
            this.lblMaximumValue.Name = "lblMaximumValue";
            // 
            // lblUSLValue
            // 
            this.lblUSLValue.AutoEllipsis = true;
            this.lblUSLValue.BackColor = System.Drawing.Color.White;
            this.lblUSLValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblUSLValue, "lblUSLValue");
            this.lblUSLValue.Name = "lblUSLValue";
            // 
            // lblUCLValue
            // 
            this.lblUCLValue.AutoEllipsis = true;
            this.lblUCLValue.BackColor = System.Drawing.Color.Salmon;
            this.lblUCLValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblUCLValue, "lblUCLValue");
            this.lblUCLValue.Name = "lblUCLValue";
            // 
            // lblUWLValue
            // 
            this.lblUWLValue.AutoEllipsis = true;
            this.lblUWLValue.BackColor = System.Drawing.Color.Yellow;
            this.lblUWLValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblUWLValue, "lblUWLValue");
            this.lblUWLValue.Name = "lblUWLValue";
            // 
            // lblTGTValue
            // 
            this.lblTGTValue.AutoEllipsis = true;
            this.lblTGTValue.BackColor = System.Drawing.Color.Chartreuse;
            this.lblTGTValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblTGTValue, "lblTGTValue");
            this.lblTGTValue.Name = "lblTGTValue";
            // 
            // lblLWLValue
            // 
            this.lblLWLValue.AutoEllipsis = true;
            this.lblLWLValue.BackColor = System.Drawing.Color.Yellow;
            this.lblLWLValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblLWLValue, "lblLWLValue");
            this.lblLWLValue.Name = "lblLWLValue";
            // 
            // lblLCLValue
            // 
            this.lblLCLValue.AutoEllipsis = true;
            this.lblLCLValue.BackColor = System.Drawing.Color.Salmon;
            this.lblLCLValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblLCLValue, "lblLCLValue");
            this.lblLCLValue.Name = "lblLCLValue";
            // 
            // lblLSLValue
            // 
            this.lblLSLValue.AutoEllipsis = true;
            this.lblLSLValue.BackColor = System.Drawing.Color.White;
            this.lblLSLValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblLSLValue, "lblLSLValue");
            this.lblLSLValue.Name = "lblLSLValue";
            // 
            // lblUSL
            // 
            this.lblUSL.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblUSL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblUSL, "lblUSL");
            this.lblUSL.Name = "lblUSL";
            // 
            // lblUCL
            // 
            this.lblUCL.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblUCL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblUCL, "lblUCL");
            this.lblUCL.Name = "lblUCL";
            // 
            // lblUWL
            // 
            this.lblUWL.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblUWL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblUWL, "lblUWL");
            this.lblUWL.Name = "lblUWL";
            // 
            // lblTGT
            // 
            this.lblTGT.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblTGT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblTGT, "lblTGT");
            this.lblTGT.Name = "lblTGT";
            // 
            // lblLWL
            // 
            this.lblLWL.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblLWL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblLWL, "lblLWL");
            this.lblLWL.Name = "lblLWL";
            // 
            // lblLCL
            // 
            this.lblLCL.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblLCL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblLCL, "lblLCL");
            this.lblLCL.Name = "lblLCL";
            // 
            // lblLSL
            // 
            this.lblLSL.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(165)))), ((int)(((byte)(210)))), ((int)(((byte)(210)))));
            this.lblLSL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblLSL, "lblLSL");
            this.lblLSL.Name = "lblLSL";
            // 
            // lblMinimumValue
            // 
            this.lblMinimumValue.BackColor = System.Drawing.Color.White;
            this.lblMinimumValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblMinimumValue, "lblMinimumValue");
            this.lblMinimumValue.Name = "lblMinimumValue";
            // 
            // pbUSL
            // 
            this.pbUSL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbUSL.Image = global::PELTENOR.UI.WinForms.Properties.Resources.RightIcon;
            resources.ApplyResources(this.pbUSL, "pbUSL");
            this.pbUSL.Name = "pbUSL";
            this.pbUSL.TabStop = false;
            // 
            // pbUCL
            // 
            this.pbUCL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbUCL.Image = global::PELTENOR.UI.WinForms.Properties.Resources.RightIcon;
            resources.ApplyResources(this.pbUCL, "pbUCL");
            this.pbUCL.Name = "pbUCL";
            this.pbUCL.TabStop = false;
            // 
            // pbUWL
            // 
            this.pbUWL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbUWL.Image = global::PELTENOR.UI.WinForms.Properties.Resources.RightIcon;
            resources.ApplyResources(this.pbUWL, "pbUWL");
            this.pbUWL.Name = "pbUWL";
            this.pbUWL.TabStop = false;
            // 
            // pbTGT
            // 
            this.pbTGT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbTGT.Image = global::PELTENOR.UI.WinForms.Properties.Resources.RightIcon;
            resources.ApplyResources(this.pbTGT, "pbTGT");
            this.pbTGT.Name = "pbTGT";
            this.pbTGT.TabStop = false;
            // 
            // pbLWL
            // 
            this.pbLWL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbLWL.Image = global::PELTENOR.UI.WinForms.Properties.Resources.RightIcon;
            resources.ApplyResources(this.pbLWL, "pbLWL");
            this.pbLWL.Name = "pbLWL";
            this.pbLWL.TabStop = false;
            // 
            // pbLCL
            // 
            this.pbLCL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbLCL.Image = global::PELTENOR.UI.WinForms.Properties.Resources.RightIcon;
            resources.ApplyResources(this.pbLCL, "pbLCL");
            this.pbLCL.Name = "pbLCL";
            this.pbLCL.TabStop = false;
            // 
            // pbLSL
            // 
            this.pbLSL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbLSL.Image = global::PELTENOR.UI.WinForms.Properties.Resources.RightIcon;
            resources.ApplyResources(this.pbLSL, "pbLSL");
            this.pbLSL.Name = "pbLSL";
            this.pbLSL.TabStop = false;
            // 
            // BtnHelp
            // 
            resources.ApplyResources(this.BtnHelp, "BtnHelp");
            this.BtnHelp.Name = "BtnHelp";
            this.toolTip.SetToolTip(this.BtnHelp, resources.GetString("BtnHelp.ToolTip"));
            this.BtnHelp.UseVisualStyleBackColor = true;
            this.BtnHelp.Click += new System.EventHandler(this.BtnHelp_Click);
            // 
            // panelButtons
            // 
            this.panelButtons.Controls.Add(this.panelButtonHelp);
            this.panelButtons.Controls.Add(this.panelButtonSave);
            this.panelButtons.Controls.Add(this.panelButtonCancel);
            resources.ApplyResources(this.panelButtons, "panelButtons");
            this.panelButtons.Name = "panelButtons";
            // 
            // panelButtonHelp
            // 
            this.panelButtonHelp.Controls.Add(this.BtnHelp);
            resources.ApplyResources(this.panelButtonHelp, "panelButtonHelp");
            this.panelButtonHelp.Name = "panelButtonHelp";
            // 
            // panelButtonSave
            // 
            this.panelButtonSave.Controls.Add(this.BtnSave);
            resources.ApplyResources(this.panelButtonSave, "panelButtonSave");
            this.panelButtonSave.Name = "panelButtonSave";
            // 
            // BtnSave
            // 
            resources.ApplyResources(this.BtnSave, "BtnSave");
            this.BtnSave.Name = "BtnSave";
            this.BtnSave.UseVisualStyleBackColor = true;
            this.BtnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // panelButtonCancel
            // 
            this.panelButtonCancel.Controls.Add(this.BtnCancel);
            resources.ApplyResources(this.panelButtonCancel, "panelButtonCancel");
            this.panelButtonCancel.Name = "panelButtonCancel";
            // 
            // BtnCancel
            // 
            this.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.BtnCancel, "BtnCancel");
            this.BtnCancel.Name = "BtnCancel";
            this.BtnCancel.UseVisualStyleBackColor = true;
            this.BtnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // SingleVariableDataEntryDialog
            // 
            this.AcceptButton = this.BtnSave;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.BtnCancel;
            this.Controls.Add(this.panelButtons);
            this.Controls.Add(this.panelVarInfo);
            this.Controls.Add(this.panelInput);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Name = "SingleVariableDataEntryDialog";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.SingleVariableDataEntryDialog_FormClosed);
            this.Load += new System.EventHandler(this.SingleVariableDataEntryDialog_Load);
            this.Shown += new System.EventHandler(this.SingleVariableDataEntryDialog_Shown);
            this.panelInput.ResumeLayout(false);
            this.panelInput.PerformLayout();
            this.panelMeta.ResumeLayout(false);
            this.TlpReadFromButtons.ResumeLayout(false);
            this.panelAverageInput.ResumeLayout(false);
            this.panelAverageInput.PerformLayout();
            this.panelAverage.ResumeLayout(false);
            this.panelAverage.PerformLayout();
            this.panelMaskedTextInput.ResumeLayout(false);
            this.panelMaskedTextInput.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.panelFileNameInput.ResumeLayout(false);
            this.panelFileNameInput.PerformLayout();
            this.panelCheckBoxInput.ResumeLayout(false);
            this.panelPopupInput.ResumeLayout(false);
            this.panelPopupInput.PerformLayout();
            this.panelPopupFilter.ResumeLayout(false);
            this.panelPopupFilter.PerformLayout();
            this.panelNumericInput.ResumeLayout(false);
            this.panelNumericInput.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.inputNumeric)).EndInit();
            this.panelTextInput.ResumeLayout(false);
            this.panelTextInput.PerformLayout();
            this.panelProtectedField.ResumeLayout(false);
            this.panelReadOnly.ResumeLayout(false);
            this.panelVarInfo.ResumeLayout(false);
            this.varInfoNumericLayout.ResumeLayout(false);
            this.varInfoLimitsLayout.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbUSL)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbUCL)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbUWL)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbTGT)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLWL)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLCL)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLSL)).EndInit();
            this.panelButtons.ResumeLayout(false);
            this.panelButtonHelp.ResumeLayout(false);
            this.panelButtonSave.ResumeLayout(false);
            this.panelButtonCancel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
