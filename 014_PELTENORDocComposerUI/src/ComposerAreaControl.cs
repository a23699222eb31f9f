using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// A user control that represents a composer area with a title and/or controls.
/// </summary>
public class ComposerAreaControl : UserControl
{
	private IContainer components;
	private Panel Title;
	public Label LabelTitle;
	public BorderedPanel AreaControls;
	private PictureBox PbOpenDialog;

	/// <summary>
	/// Occurs when the user clicks on the openDialog Control.
	/// </summary>
	[Category("Behavior"), Description("Occurs when the user clicks on the open dialog control."), Browsable(true)]
	public event EventHandler ClickOpenDialog
	{
		add
		{
			// Handlers attach straight to the picture box, so the sender they receive is the
			// picture box, not this control.
			PbOpenDialog.Click += value;
		}
		remove
		{
			PbOpenDialog.Click -= value;
		}
	}

	/// <summary>
	/// The color of the border.
	/// </summary>
	[Category("Appearance"), Description("The color of the border."), Browsable(true)]
	public Color BorderColor
	{
		get
		{ return AreaControls.BorderColor; }
		set
		{ AreaControls.BorderColor = value; }
	}

	/// <summary>
	/// Specifies the border style for the control.
	/// </summary>
	[Category("Appearance"), Description("Specifies the border style for the control."), Browsable(true)]
	public BorderStyle BorderStyle
	{
		get
		{ return AreaControls.BorderStyle; }
		set
		{ AreaControls.BorderStyle = value; }
	}

	/// <summary>
	/// the caption of the control.
	/// </summary>
	[Category("Appearance"), Description("The caption of the control."), Browsable(true)]
	public string Caption
	{
		get
		{ return this.LabelTitle.Text; }
		set
		{ LabelTitle.Text = value; }
	}

	/// <summary>
	/// Property used for determine if the title must be showed.
	/// </summary>
	[Category("Appearance"), Browsable(true)]
	public bool ShowTitle
	{
		// Control.Visible reads false while any parent is hidden, so this can return false even
		// after being set to true.
		get
		{ return Title.Visible; }
		set
		{ Title.Visible = value; }
	}

	/// <summary>
	/// Property used for determine if the openDialog Control must be showed.
	/// </summary>
	[Category("Appearance"), Browsable(true)]
	public bool ShowOpenDialog
	{
		get
		{ return PbOpenDialog.Visible; }
		set
		{ PbOpenDialog.Visible = value; }
	}

	public ComposerAreaControl()
	{
		this.DoubleBuffered = true;
		InitializeComponent();
	}

	/// <summary>
	/// Handles the MouseEnter event of the pbOpenDialog control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
	private void PbOpenDialog_MouseEnter(object sender, EventArgs e)
	{
		PbOpenDialog.BackColor = Color.LightSteelBlue;
	}

	/// <summary>
	/// Handles the MouseLeave event of the pbOpenDialog control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
	private void PbOpenDialog_MouseLeave(object sender, EventArgs e)
	{
		// Restores the label's colour, not a stored one; both start at the same blue, so changing
		// the label colour also changes the button's resting colour.
		PbOpenDialog.BackColor = this.LabelTitle.BackColor;
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	protected override void Dispose(bool disposing)
	{
		// The designer never creates components, so it stays null unless assigned elsewhere.
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	/// <summary>
	/// Title is added after AreaControls so it docks first and Fill takes only the rest; the label
	/// is added after the picture box, which keeps the box drawn on top of it.
	/// </summary>
	private void InitializeComponent()
	{
		this.Title = new Panel();
		this.PbOpenDialog = new PictureBox();
		this.LabelTitle = new Label();
		this.AreaControls = new BorderedPanel();
		this.Title.SuspendLayout();
		((ISupportInitialize)(this.PbOpenDialog)).BeginInit();
		this.SuspendLayout();
		// 
		// Title
		// 
		this.Title.BackColor = Color.LightSteelBlue;
		this.Title.Controls.Add(this.PbOpenDialog);
		this.Title.Controls.Add(this.LabelTitle);
		this.Title.Dock = DockStyle.Top;
		this.Title.Location = new Point(0, 0);
		this.Title.Name = "Title";
		this.Title.Size = new Size(150, 27);
		this.Title.TabIndex = 0;
		// 
		// PbOpenDialog
		// 
		this.PbOpenDialog.BackColor = Color.FromArgb(0, 122, 204);
		this.PbOpenDialog.BackgroundImage = PELTENOR.DocComposer.UI.Properties.Resources.OpenInDialog;
		this.PbOpenDialog.BackgroundImageLayout = ImageLayout.Zoom;
		this.PbOpenDialog.Cursor = Cursors.Hand;
		this.PbOpenDialog.Location = new Point(2, 2);
		this.PbOpenDialog.Name = "PbOpenDialog";
		this.PbOpenDialog.Size = new Size(26, 23);
		this.PbOpenDialog.SizeMode = PictureBoxSizeMode.Zoom;
		this.PbOpenDialog.TabIndex = 0;
		this.PbOpenDialog.TabStop = false;
		this.PbOpenDialog.MouseEnter += new EventHandler(this.PbOpenDialog_MouseEnter);
		this.PbOpenDialog.MouseLeave += new EventHandler(this.PbOpenDialog_MouseLeave);
		// 
		// LabelTitle
		// 
		this.LabelTitle.BackColor = Color.FromArgb(0, 122, 204);
		this.LabelTitle.Dock = DockStyle.Fill;
		this.LabelTitle.Font = new Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
		this.LabelTitle.ForeColor = Color.White;
		this.LabelTitle.Location = new Point(0, 0);
		this.LabelTitle.Name = "LabelTitle";
		this.LabelTitle.Size = new Size(150, 27);
		this.LabelTitle.TabIndex = 0;
		this.LabelTitle.Text = "[Title]";
		this.LabelTitle.TextAlign = ContentAlignment.MiddleCenter;
		// 
		// AreaControls
		// 
		this.AreaControls.BackColor = Color.FromArgb(242, 242, 242);
		this.AreaControls.BorderColor = Color.Gainsboro;
		this.AreaControls.BorderStyle = BorderStyle.FixedSingle;
		this.AreaControls.BorderThickness = 1;
		this.AreaControls.Dock = DockStyle.Fill;
		this.AreaControls.Location = new Point(0, 27);
		this.AreaControls.Name = "AreaControls";
		this.AreaControls.Size = new Size(150, 123);
		this.AreaControls.TabIndex = 1;
		// 
		// ComposerAreaControl
		// 
		this.AutoScaleDimensions = new SizeF(6F, 13F);
		this.AutoScaleMode = AutoScaleMode.Font;
		this.Controls.Add(this.AreaControls);
		this.Controls.Add(this.Title);
		this.Name = "ComposerAreaControl";
		this.Title.ResumeLayout(false);
		((ISupportInitialize)(this.PbOpenDialog)).EndInit();
		this.ResumeLayout(false);
	}
}
