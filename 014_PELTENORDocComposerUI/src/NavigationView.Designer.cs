using System.Windows.Forms;
using Syncfusion.WinForms.ListView;
namespace PELTENOR.DocComposer.UI
{
    partial class NavigationView
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NavigationView));
            this.ListNavigation = new Syncfusion.WinForms.ListView.SfListView();
            this.Images = new System.Windows.Forms.ImageList(this.components);
            this.ContextMenuItems = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.moveUpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.moveDownToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.AreaControls.SuspendLayout();
            this.ContextMenuItems.SuspendLayout();
            this.SuspendLayout();
            // 
            // LabelTitle
            // 
            this.LabelTitle.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.LabelTitle.Size = new System.Drawing.Size(261, 27);
            this.LabelTitle.Text = "Report Document Elements";
            // 
            // AreaControls
            // 
            this.AreaControls.BackColor = System.Drawing.SystemColors.Control;
            this.AreaControls.Controls.Add(this.ListNavigation);
            this.AreaControls.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.AreaControls.Size = new System.Drawing.Size(261, 675);
            // 
            // ListNavigation
            // 
            this.ListNavigation.AccessibleName = "ScrollControl";
            this.ListNavigation.AutoHideScrollBars = true;
            this.ListNavigation.BackColor = System.Drawing.SystemColors.Window;
            this.ListNavigation.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ListNavigation.DisplayMember = "Name";
            this.ListNavigation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ListNavigation.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            this.ListNavigation.ItemHeight = 25;
            this.ListNavigation.Location = new System.Drawing.Point(0, 0);
            this.ListNavigation.Name = "ListNavigation";
            this.ListNavigation.Size = new System.Drawing.Size(261, 675);
            this.ListNavigation.Style.SelectionStyle.HoverBackColor = System.Drawing.Color.White;
            this.ListNavigation.TabIndex = 3;
            this.ListNavigation.Text = "sfListView1";
            this.ListNavigation.VerticalScrollIncrement = 25;
            this.ListNavigation.SelectionChanged += new System.EventHandler<Syncfusion.WinForms.ListView.Events.ItemSelectionChangedEventArgs>(this.ListNavigation_SelectionChanged);
            this.ListNavigation.DrawItem += new System.EventHandler<Syncfusion.WinForms.ListView.Events.DrawItemEventArgs>(this.ListNavigation_DrawItem);
            this.ListNavigation.DoubleClick += new System.EventHandler(this.ListNavigation_DoubleClick);
            this.ListNavigation.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ListNavigation_KeyDown);
            this.ListNavigation.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ListNavigation_MouseDown);
            // 
            // Images
            // 
            this.Images.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.Images.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("Images.ImageStream")));
            this.Images.TransparentColor = System.Drawing.Color.Transparent;
            this.Images.Images.SetKeyName(0, "ImageElement");
            this.Images.Images.SetKeyName(1, "TextElement");
            this.Images.Images.SetKeyName(2, "TableElement");
            // 
            // ContextMenuItems
            // 
            this.ContextMenuItems.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.moveUpToolStripMenuItem,
            this.moveDownToolStripMenuItem,
            this.deleteToolStripMenuItem});
            this.ContextMenuItems.Name = "ContextMenuItems";
            this.ContextMenuItems.ShowImageMargin = false;
            this.ContextMenuItems.Size = new System.Drawing.Size(114, 70);
            // 
            // moveUpToolStripMenuItem
            // 
            this.moveUpToolStripMenuItem.Name = "moveUpToolStripMenuItem";
            this.moveUpToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
            this.moveUpToolStripMenuItem.Text = "Move Up";
            this.moveUpToolStripMenuItem.Click += new System.EventHandler(this.moveUpToolStripMenuItem_Click);
            // 
            // moveDownToolStripMenuItem
            // 
            this.moveDownToolStripMenuItem.Name = "moveDownToolStripMenuItem";
            this.moveDownToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
            this.moveDownToolStripMenuItem.Text = "Move Down";
            this.moveDownToolStripMenuItem.Click += new System.EventHandler(this.moveDownToolStripMenuItem_Click);
            // 
            // deleteToolStripMenuItem
            // 
            this.deleteToolStripMenuItem.Name = "deleteToolStripMenuItem";
            this.deleteToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
            this.deleteToolStripMenuItem.Text = "Delete";
            this.deleteToolStripMenuItem.Click += new System.EventHandler(this.deleteToolStripMenuItem_Click);
            // 
            // NavigationView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Caption = "Report Document Elements";
            this.Cursor = System.Windows.Forms.Cursors.Hand;
            this.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            this.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.Name = "NavigationView";
            this.ShowOpenDialog = false;
            this.Size = new System.Drawing.Size(261, 702);
            this.Controls.SetChildIndex(this.AreaControls, 0);
            this.AreaControls.ResumeLayout(false);
            this.ContextMenuItems.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private SfListView ListNavigation;
        private System.Windows.Forms.ImageList Images;
        private ContextMenuStrip ContextMenuItems;
        private ToolStripMenuItem moveUpToolStripMenuItem;
        private ToolStripMenuItem moveDownToolStripMenuItem;
        private ToolStripMenuItem deleteToolStripMenuItem;
    }
}
