namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    partial class AuditLogsViewer
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer? components = null;

        private System.Windows.Forms.StatusStrip StatusStrip;

        private Syncfusion.Windows.Forms.Tools.SplitContainerAdv MainContainer;

        private System.Windows.Forms.Panel LeftPanelHeader;
        private System.Windows.Forms.Label LabelSelectedCategory;

        private Syncfusion.Windows.Forms.Tools.TreeViewAdv CategoryTree;

        private System.Windows.Forms.Panel RightPanelHeader;
        private System.Windows.Forms.Panel ToolsPanel;
        private System.Windows.Forms.Button RefreshButton;
        private System.Windows.Forms.Button ExportButton;
        private Syncfusion.WinForms.DataGrid.SfDataGrid DataGrid;
        private Syncfusion.WinForms.DataPager.SfDataPager DataPager;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.ComboBox PagerSizeCombo;
        private System.Windows.Forms.ContextMenuStrip ExportButtonMenu;
        private System.Windows.Forms.ToolStripMenuItem ExportToCSVMenuItem;
        private System.Windows.Forms.ToolStripMenuItem ExportToExcelMenuItem;
        private System.Windows.Forms.Panel LeftSeparatorLine;
        private System.Windows.Forms.Panel RightSeparatorLine;
        private System.Windows.Forms.Label LabelCurrentCategory;
        private System.Windows.Forms.Label LabelRecordCount;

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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AuditLogsViewer));
            Syncfusion.Windows.Forms.Tools.TreeNodeAdvStyleInfo treeNodeAdvStyleInfo1 = new Syncfusion.Windows.Forms.Tools.TreeNodeAdvStyleInfo();
            Syncfusion.Windows.Forms.Tools.TreeNodeAdv treeNodeAdv1 = new Syncfusion.Windows.Forms.Tools.TreeNodeAdv();
            Syncfusion.Windows.Forms.Tools.TreeNodeAdv treeNodeAdv2 = new Syncfusion.Windows.Forms.Tools.TreeNodeAdv();
            Syncfusion.Windows.Forms.Tools.TreeNodeAdv treeNodeAdv3 = new Syncfusion.Windows.Forms.Tools.TreeNodeAdv();
            Syncfusion.Windows.Forms.Tools.TreeNodeAdv treeNodeAdv4 = new Syncfusion.Windows.Forms.Tools.TreeNodeAdv();
            Syncfusion.Windows.Forms.Tools.TreeNodeAdv treeNodeAdv5 = new Syncfusion.Windows.Forms.Tools.TreeNodeAdv();
            Syncfusion.Windows.Forms.Tools.TreeNodeAdv treeNodeAdv6 = new Syncfusion.Windows.Forms.Tools.TreeNodeAdv();
            this.MainContainer = new Syncfusion.Windows.Forms.Tools.SplitContainerAdv();
            this.CategoryTree = new Syncfusion.Windows.Forms.Tools.TreeViewAdv();
            this.LeftPanelHeader = new System.Windows.Forms.Panel();
            this.LabelSelectedCategory = new System.Windows.Forms.Label();
            this.LeftSeparatorLine = new System.Windows.Forms.Panel();
            this.DataGrid = new Syncfusion.WinForms.DataGrid.SfDataGrid();
            this.panel1 = new System.Windows.Forms.Panel();
            this.PagerSizeCombo = new System.Windows.Forms.ComboBox();
            this.DataPager = new Syncfusion.WinForms.DataPager.SfDataPager();
            this.RightPanelHeader = new System.Windows.Forms.Panel();
            this.LabelRecordCount = new System.Windows.Forms.Label();
            this.LabelCurrentCategory = new System.Windows.Forms.Label();
            this.ToolsPanel = new System.Windows.Forms.Panel();
            this.RefreshButton = new System.Windows.Forms.Button();
            this.ExportButton = new System.Windows.Forms.Button();
            this.RightSeparatorLine = new System.Windows.Forms.Panel();
            this.StatusStrip = new System.Windows.Forms.StatusStrip();
            this.ExportButtonMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.ExportToCSVMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExportToExcelMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            ((System.ComponentModel.ISupportInitialize)(this.MainContainer)).BeginInit();
            this.MainContainer.Panel1.SuspendLayout();
            this.MainContainer.Panel2.SuspendLayout();
            this.MainContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.CategoryTree)).BeginInit();
            this.LeftPanelHeader.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).BeginInit();
            this.panel1.SuspendLayout();
            this.RightPanelHeader.SuspendLayout();
            this.ToolsPanel.SuspendLayout();
            this.ExportButtonMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // MainContainer
            // 
            this.MainContainer.BeforeTouchSize = 6;
            this.MainContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.MainContainer.CanOverrideStyle = true;
            resources.ApplyResources(this.MainContainer, "MainContainer");
            this.MainContainer.ExpandLine = System.Drawing.Color.Gainsboro;
            this.MainContainer.FixedPanel = Syncfusion.Windows.Forms.Tools.Enums.FixedPanel.Panel1;
            this.MainContainer.HotExpandLine = System.Drawing.Color.FromArgb(49, 49, 99);
            this.MainContainer.Name = "MainContainer";
            // 
            // MainContainer.Panel1
            // 
            this.MainContainer.Panel1.BackgroundColor = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(128, 128, 128));
            this.MainContainer.Panel1.Controls.Add(this.CategoryTree);
            this.MainContainer.Panel1.Controls.Add(this.LeftPanelHeader);
            resources.ApplyResources(this.MainContainer.Panel1, "MainContainer.Panel1");
            this.MainContainer.Panel1MinSize = 10;
            // 
            // MainContainer.Panel2
            // 
            this.MainContainer.Panel2.BackgroundColor = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(128, 128, 128));
            this.MainContainer.Panel2.Controls.Add(this.DataGrid);
            this.MainContainer.Panel2.Controls.Add(this.panel1);
            this.MainContainer.Panel2.Controls.Add(this.RightPanelHeader);
            resources.ApplyResources(this.MainContainer.Panel2, "MainContainer.Panel2");
            this.MainContainer.SplitterDistance = 200;
            this.MainContainer.SplitterWidth = 6;
            this.MainContainer.Style = Syncfusion.Windows.Forms.Tools.Enums.Style.Office2016Black;
            this.MainContainer.ThemeName = "Mozilla";
            // 
            // CategoryTree
            // 
            this.CategoryTree.BackgroundColor = new Syncfusion.Drawing.BrushInfo(Syncfusion.Drawing.GradientStyle.Vertical, System.Drawing.Color.WhiteSmoke, System.Drawing.SystemColors.Control);
            treeNodeAdvStyleInfo1.CheckBoxTickThickness = 1;
            treeNodeAdvStyleInfo1.CheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdvStyleInfo1.EnsureDefaultOptionedChild = true;
            resources.ApplyResources(treeNodeAdvStyleInfo1, "treeNodeAdvStyleInfo1");
            treeNodeAdvStyleInfo1.IntermediateCheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdvStyleInfo1.OptionButtonColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdvStyleInfo1.SelectedOptionButtonColor = System.Drawing.Color.FromArgb(210, 210, 210);
            treeNodeAdvStyleInfo1.ShowCheckBox = false;
            treeNodeAdvStyleInfo1.ShowOptionButton = false;
            treeNodeAdvStyleInfo1.TextColor = System.Drawing.Color.Black;
            this.CategoryTree.BaseStylePairs.AddRange(new Syncfusion.Windows.Forms.Tools.StyleNamePair[] {
            new Syncfusion.Windows.Forms.Tools.StyleNamePair("Standard", treeNodeAdvStyleInfo1)});
            this.CategoryTree.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.CategoryTree, "CategoryTree");
            this.CategoryTree.FullRowSelect = true;
            this.CategoryTree.HelpTextControl.BaseThemeName = null;
            this.CategoryTree.HelpTextControl.Location = ((System.Drawing.Point)(resources.GetObject("CategoryTree.HelpTextControl.Location")));
            this.CategoryTree.HelpTextControl.Name = "";
            this.CategoryTree.HelpTextControl.Size = ((System.Drawing.Size)(resources.GetObject("CategoryTree.HelpTextControl.Size")));
            this.CategoryTree.HelpTextControl.TabIndex = ((int)(resources.GetObject("CategoryTree.HelpTextControl.TabIndex")));
            this.CategoryTree.HelpTextControl.Visible = ((bool)(resources.GetObject("CategoryTree.HelpTextControl.Visible")));
            this.CategoryTree.HideSelection = false;
            this.CategoryTree.HotTracking = true;
            this.CategoryTree.InactiveSelectedNodeBackground = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Gainsboro);
            this.CategoryTree.InactiveSelectedNodeForeColor = System.Drawing.Color.DimGray;
            this.CategoryTree.MetroColor = System.Drawing.Color.FromArgb(22, 165, 220);
            this.CategoryTree.Name = "CategoryTree";
            treeNodeAdv1.ChildStyle.CheckBoxTickThickness = 1;
            treeNodeAdv1.ChildStyle.CheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv1.ChildStyle.EnsureDefaultOptionedChild = true;
            treeNodeAdv1.ChildStyle.IntermediateCheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv1.ChildStyle.OptionButtonColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv1.ChildStyle.SelectedOptionButtonColor = System.Drawing.Color.FromArgb(210, 210, 210);
            treeNodeAdv1.EnsureDefaultOptionedChild = true;
            treeNodeAdv1.Expanded = true;
            treeNodeAdv1.MultiLine = true;
            treeNodeAdv2.ChildStyle.CheckBoxTickThickness = 1;
            treeNodeAdv2.ChildStyle.CheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv2.ChildStyle.EnsureDefaultOptionedChild = true;
            treeNodeAdv2.ChildStyle.IntermediateCheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv2.ChildStyle.OptionButtonColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv2.ChildStyle.SelectedOptionButtonColor = System.Drawing.Color.FromArgb(210, 210, 210);
            treeNodeAdv2.EnsureDefaultOptionedChild = true;
            treeNodeAdv2.MultiLine = true;
            treeNodeAdv2.Optioned = true;
            treeNodeAdv2.ShowLine = true;
            treeNodeAdv2.Tag = "UsersChanges";
            resources.ApplyResources(treeNodeAdv2, "treeNodeAdv2");
            treeNodeAdv3.ChildStyle.CheckBoxTickThickness = 1;
            treeNodeAdv3.ChildStyle.CheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv3.ChildStyle.EnsureDefaultOptionedChild = true;
            treeNodeAdv3.ChildStyle.IntermediateCheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv3.ChildStyle.OptionButtonColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv3.ChildStyle.SelectedOptionButtonColor = System.Drawing.Color.FromArgb(210, 210, 210);
            treeNodeAdv3.EnsureDefaultOptionedChild = true;
            treeNodeAdv3.MultiLine = true;
            treeNodeAdv3.ShowLine = true;
            treeNodeAdv3.Tag = "UsersLogins";
            resources.ApplyResources(treeNodeAdv3, "treeNodeAdv3");
            treeNodeAdv1.Nodes.AddRange(new Syncfusion.Windows.Forms.Tools.TreeNodeAdv[] {
            treeNodeAdv2,
            treeNodeAdv3});
            treeNodeAdv1.ShowLine = true;
            treeNodeAdv1.Tag = "Users";
            resources.ApplyResources(treeNodeAdv1, "treeNodeAdv1");
            treeNodeAdv4.ChildStyle.CheckBoxTickThickness = 1;
            treeNodeAdv4.ChildStyle.CheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv4.ChildStyle.EnsureDefaultOptionedChild = true;
            treeNodeAdv4.ChildStyle.IntermediateCheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv4.ChildStyle.OptionButtonColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv4.ChildStyle.SelectedOptionButtonColor = System.Drawing.Color.FromArgb(210, 210, 210);
            treeNodeAdv4.EnsureDefaultOptionedChild = true;
            treeNodeAdv4.Expanded = true;
            treeNodeAdv4.MultiLine = true;
            treeNodeAdv5.ChildStyle.CheckBoxTickThickness = 1;
            treeNodeAdv5.ChildStyle.CheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv5.ChildStyle.EnsureDefaultOptionedChild = true;
            treeNodeAdv5.ChildStyle.IntermediateCheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv5.ChildStyle.OptionButtonColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv5.ChildStyle.SelectedOptionButtonColor = System.Drawing.Color.FromArgb(210, 210, 210);
            treeNodeAdv5.EnsureDefaultOptionedChild = true;
            treeNodeAdv5.MultiLine = true;
            treeNodeAdv5.Optioned = true;
            treeNodeAdv5.ShowLine = true;
            treeNodeAdv5.Tag = "ReportDocumentsChanges";
            resources.ApplyResources(treeNodeAdv5, "treeNodeAdv5");
            treeNodeAdv6.ChildStyle.CheckBoxTickThickness = 1;
            treeNodeAdv6.ChildStyle.CheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv6.ChildStyle.EnsureDefaultOptionedChild = true;
            treeNodeAdv6.ChildStyle.IntermediateCheckColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv6.ChildStyle.OptionButtonColor = System.Drawing.Color.FromArgb(109, 109, 109);
            treeNodeAdv6.ChildStyle.SelectedOptionButtonColor = System.Drawing.Color.FromArgb(210, 210, 210);
            treeNodeAdv6.EnsureDefaultOptionedChild = true;
            treeNodeAdv6.MultiLine = true;
            treeNodeAdv6.ShowLine = true;
            treeNodeAdv6.Tag = "ReportDocumentsRuns";
            resources.ApplyResources(treeNodeAdv6, "treeNodeAdv6");
            treeNodeAdv4.Nodes.AddRange(new Syncfusion.Windows.Forms.Tools.TreeNodeAdv[] {
            treeNodeAdv5,
            treeNodeAdv6});
            treeNodeAdv4.ShowLine = true;
            treeNodeAdv4.Tag = "Applications";
            resources.ApplyResources(treeNodeAdv4, "treeNodeAdv4");
            this.CategoryTree.Nodes.AddRange(new Syncfusion.Windows.Forms.Tools.TreeNodeAdv[] {
            treeNodeAdv1,
            treeNodeAdv4});
            this.CategoryTree.SelectedNodeBackground = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Gainsboro);
            this.CategoryTree.SelectedNodeForeColor = System.Drawing.Color.DimGray;
            this.CategoryTree.ShowFocusRect = false;
            this.CategoryTree.ShowLines = false;
            this.CategoryTree.ThemeStyle.TreeNodeAdvStyle.CheckBoxTickThickness = 0;
            this.CategoryTree.ThemeStyle.TreeNodeAdvStyle.EnsureDefaultOptionedChild = true;
            this.CategoryTree.ToolTipControl.BaseThemeName = null;
            this.CategoryTree.ToolTipControl.Location = ((System.Drawing.Point)(resources.GetObject("CategoryTree.ToolTipControl.Location")));
            this.CategoryTree.ToolTipControl.Name = "";
            this.CategoryTree.ToolTipControl.Size = ((System.Drawing.Size)(resources.GetObject("CategoryTree.ToolTipControl.Size")));
            this.CategoryTree.ToolTipControl.TabIndex = ((int)(resources.GetObject("CategoryTree.ToolTipControl.TabIndex")));
            this.CategoryTree.ToolTipControl.Visible = ((bool)(resources.GetObject("CategoryTree.ToolTipControl.Visible")));
            this.CategoryTree.BeforeSelect += new Syncfusion.Windows.Forms.Tools.TreeNodeAdvBeforeSelectEventHandler(this.CategoryTree_BeforeSelect);
            this.CategoryTree.AfterSelect += new System.EventHandler(this.CategoryTree_AfterSelect);
            // 
            // LeftPanelHeader
            // 
            this.LeftPanelHeader.BackColor = System.Drawing.SystemColors.Control;
            this.LeftPanelHeader.Controls.Add(this.LabelSelectedCategory);
            this.LeftPanelHeader.Controls.Add(this.LeftSeparatorLine);
            resources.ApplyResources(this.LeftPanelHeader, "LeftPanelHeader");
            this.LeftPanelHeader.Name = "LeftPanelHeader";
            // 
            // LabelSelectedCategory
            // 
            resources.ApplyResources(this.LabelSelectedCategory, "LabelSelectedCategory");
            this.LabelSelectedCategory.Name = "LabelSelectedCategory";
            // 
            // LeftSeparatorLine
            // 
            this.LeftSeparatorLine.BackColor = System.Drawing.SystemColors.ControlDark;
            resources.ApplyResources(this.LeftSeparatorLine, "LeftSeparatorLine");
            this.LeftSeparatorLine.Name = "LeftSeparatorLine";
            // 
            // DataGrid
            // 
            resources.ApplyResources(this.DataGrid, "DataGrid");
            this.DataGrid.AllowEditing = false;
            this.DataGrid.AllowFiltering = true;
            this.DataGrid.AllowResizingColumns = true;
            this.DataGrid.AutoSizeColumnsMode = Syncfusion.WinForms.DataGrid.Enums.AutoSizeColumnsMode.LastColumnFill;
            this.DataGrid.FilterPopupMode = Syncfusion.WinForms.GridCommon.FilterPopupMode.AdvancedFilter;
            this.DataGrid.Name = "DataGrid";
            this.DataGrid.ShowGroupDropArea = true;
            this.DataGrid.ShowHeaderToolTip = true;
            this.DataGrid.Style.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.DataGrid.Style.DragPreviewRowStyle.RowCountIndicatorTextColor = System.Drawing.Color.FromArgb(255, 255, 255);
            this.DataGrid.Style.GroupDropAreaStyle.BackColor = System.Drawing.SystemColors.Control;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.PagerSizeCombo);
            this.panel1.Controls.Add(this.DataPager);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // PagerSizeCombo
            // 
            resources.ApplyResources(this.PagerSizeCombo, "PagerSizeCombo");
            this.PagerSizeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.PagerSizeCombo.FormattingEnabled = true;
            this.PagerSizeCombo.Items.AddRange(new object[] {
            resources.GetString("PagerSizeCombo.Items"),
            resources.GetString("PagerSizeCombo.Items1"),
            resources.GetString("PagerSizeCombo.Items2"),
            resources.GetString("PagerSizeCombo.Items3")});
            this.PagerSizeCombo.Name = "PagerSizeCombo";
            this.PagerSizeCombo.SelectedIndexChanged += new System.EventHandler(this.PagerSizeCombo_SelectedIndexChanged);
            // 
            // DataPager
            // 
            resources.ApplyResources(this.DataPager, "DataPager");
            this.DataPager.BackColor = System.Drawing.Color.White;
            this.DataPager.CanOverrideStyle = true;
            this.DataPager.Name = "DataPager";
            // 
            // RightPanelHeader
            // 
            this.RightPanelHeader.BackColor = System.Drawing.SystemColors.Control;
            this.RightPanelHeader.Controls.Add(this.LabelRecordCount);
            this.RightPanelHeader.Controls.Add(this.LabelCurrentCategory);
            this.RightPanelHeader.Controls.Add(this.ToolsPanel);
            this.RightPanelHeader.Controls.Add(this.RightSeparatorLine);
            resources.ApplyResources(this.RightPanelHeader, "RightPanelHeader");
            this.RightPanelHeader.Name = "RightPanelHeader";
            // 
            // LabelRecordCount
            // 
            resources.ApplyResources(this.LabelRecordCount, "LabelRecordCount");
            this.LabelRecordCount.Name = "LabelRecordCount";
            // 
            // LabelCurrentCategory
            // 
            resources.ApplyResources(this.LabelCurrentCategory, "LabelCurrentCategory");
            this.LabelCurrentCategory.Name = "LabelCurrentCategory";
            // 
            // ToolsPanel
            // 
            this.ToolsPanel.Controls.Add(this.RefreshButton);
            this.ToolsPanel.Controls.Add(this.ExportButton);
            resources.ApplyResources(this.ToolsPanel, "ToolsPanel");
            this.ToolsPanel.Name = "ToolsPanel";
            // 
            // RefreshButton
            // 
            resources.ApplyResources(this.RefreshButton, "RefreshButton");
            this.RefreshButton.Name = "RefreshButton";
            this.RefreshButton.UseVisualStyleBackColor = true;
            this.RefreshButton.Click += new System.EventHandler(this.RefreshButton_Click);
            // 
            // ExportButton
            // 
            resources.ApplyResources(this.ExportButton, "ExportButton");
            this.ExportButton.Name = "ExportButton";
            this.ExportButton.UseVisualStyleBackColor = true;
            this.ExportButton.Click += new System.EventHandler(this.ExportButton_Click);
            // 
            // RightSeparatorLine
            // 
            this.RightSeparatorLine.BackColor = System.Drawing.SystemColors.ControlDark;
            resources.ApplyResources(this.RightSeparatorLine, "RightSeparatorLine");
            this.RightSeparatorLine.Name = "RightSeparatorLine";
            // 
            // StatusStrip
            // 
            this.StatusStrip.BackColor = System.Drawing.SystemColors.ControlLightLight;
            resources.ApplyResources(this.StatusStrip, "StatusStrip");
            this.StatusStrip.Name = "StatusStrip";
            // 
            // ExportButtonMenu
            // 
            this.ExportButtonMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ExportToCSVMenuItem,
            this.ExportToExcelMenuItem});
            this.ExportButtonMenu.Name = "ExportButtonMenu";
            resources.ApplyResources(this.ExportButtonMenu, "ExportButtonMenu");
            // 
            // ExportToCSVMenuItem
            // 
            resources.ApplyResources(this.ExportToCSVMenuItem, "ExportToCSVMenuItem");
            this.ExportToCSVMenuItem.Name = "ExportToCSVMenuItem";
            this.ExportToCSVMenuItem.Click += new System.EventHandler(this.ExportToCSVMenuItem_Click);
            // 
            // ExportToExcelMenuItem
            // 
            resources.ApplyResources(this.ExportToExcelMenuItem, "ExportToExcelMenuItem");
            this.ExportToExcelMenuItem.Name = "ExportToExcelMenuItem";
            this.ExportToExcelMenuItem.Click += new System.EventHandler(this.ExportToExcelMenuItem_Click);
            // 
            // AuditLogsViewer
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.MainContainer);
            this.Controls.Add(this.StatusStrip);
            this.IconSize = new System.Drawing.Size(20, 20);
            this.Name = "AuditLogsViewer";
            this.Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center;
            this.Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
            this.Load += new System.EventHandler(this.AuditLogsViewer_Load);
            this.MainContainer.Panel1.ResumeLayout(false);
            this.MainContainer.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.MainContainer)).EndInit();
            this.MainContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.CategoryTree)).EndInit();
            this.LeftPanelHeader.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).EndInit();
            this.panel1.ResumeLayout(false);
            this.RightPanelHeader.ResumeLayout(false);
            this.ToolsPanel.ResumeLayout(false);
            this.ExportButtonMenu.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

    }
}
