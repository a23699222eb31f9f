using System;
using System.ComponentModel;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;

namespace PELTENOR.DocComposer.UI
{
    partial class PropertiesView
    {
        private IContainer components;
        private TextElementProperties TextElementProperties;
        private Panel EmptyProperties;
        private Label TextEmptyProperties;
        private ImageElementProperties ImageElementProperties;
        private Panel TablePropertiesPanel;
        private TabControl TableProperties;
        private TabPage PageTableProperties;
        private TableElementProperties TableElementProperties;
        private TabPage PageCells;
        private ActionsComposerAreaControl EmptyPropertiesActions;
        private TableCellProperties TableCellProperties;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.TextElementProperties = new TextElementProperties();
            this.EmptyProperties = new Panel();
            this.EmptyPropertiesActions = new ActionsComposerAreaControl();
            this.TextEmptyProperties = new Label();
            this.ImageElementProperties = new ImageElementProperties();
            this.TablePropertiesPanel = new Panel();
            this.TableProperties = new TabControl();
            this.PageTableProperties = new TabPage();
            this.TableElementProperties = new TableElementProperties();
            this.PageCells = new TabPage();
            this.TableCellProperties = new TableCellProperties();
            this.AreaControls.SuspendLayout();
            this.EmptyProperties.SuspendLayout();
            this.TablePropertiesPanel.SuspendLayout();
            this.TableProperties.SuspendLayout();
            this.PageTableProperties.SuspendLayout();
            this.PageCells.SuspendLayout();
            this.SuspendLayout();
            // 
            // LabelTitle
            // 
            this.LabelTitle.Size = new System.Drawing.Size(332, 27);
            this.LabelTitle.Text = "Properties";
            // 
            // AreaControls
            // 
            this.AreaControls.BackColor = System.Drawing.SystemColors.Control;
            this.AreaControls.Controls.Add(this.TablePropertiesPanel);
            this.AreaControls.Controls.Add(this.ImageElementProperties);
            this.AreaControls.Controls.Add(this.EmptyProperties);
            this.AreaControls.Controls.Add(this.TextElementProperties);
            this.AreaControls.Size = new System.Drawing.Size(332, 839);
            // 
            // TextElementProperties
            // 
            this.TextElementProperties.Dock = DockStyle.Top;
            this.TextElementProperties.Element = null;
            this.TextElementProperties.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TextElementProperties.Location = new System.Drawing.Point(0, 0);
            this.TextElementProperties.Margin = new Padding(4, 3, 4, 3);
            this.TextElementProperties.Name = "TextElementProperties";
            this.TextElementProperties.Padding = new Padding(5);
            this.TextElementProperties.Size = new System.Drawing.Size(332, 237);
            this.TextElementProperties.TabIndex = 0;
            this.TextElementProperties.Visible = false;
            // 
            // EmptyProperties
            // 
            this.EmptyProperties.Controls.Add(this.EmptyPropertiesActions);
            this.EmptyProperties.Controls.Add(this.TextEmptyProperties);
            this.EmptyProperties.Dock = DockStyle.Top;
            this.EmptyProperties.Location = new System.Drawing.Point(0, 237);
            this.EmptyProperties.Name = "EmptyProperties";
            this.EmptyProperties.Size = new System.Drawing.Size(332, 243);
            this.EmptyProperties.TabIndex = 1;
            // 
            // EmptyPropertiesActions
            // 
            this.EmptyPropertiesActions.AutoSize = true;
            this.EmptyPropertiesActions.BorderColor = System.Drawing.Color.Empty;
            this.EmptyPropertiesActions.BorderStyle = BorderStyle.FixedSingle;
            this.EmptyPropertiesActions.Caption = "Document Element Library";
            this.EmptyPropertiesActions.Dock = DockStyle.Top;
            this.EmptyPropertiesActions.Location = new System.Drawing.Point(0, 65);
            this.EmptyPropertiesActions.MinimumSize = new System.Drawing.Size(0, 150);
            this.EmptyPropertiesActions.Name = "EmptyPropertiesActions";
            this.EmptyPropertiesActions.ShowOpenDialog = false;
            this.EmptyPropertiesActions.ShowTitle = false;
            this.EmptyPropertiesActions.Size = new System.Drawing.Size(332, 150);
            this.EmptyPropertiesActions.TabIndex = 1;
            // 
            // TextEmptyProperties
            // 
            this.TextEmptyProperties.Dock = DockStyle.Top;
            this.TextEmptyProperties.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TextEmptyProperties.Location = new System.Drawing.Point(0, 0);
            this.TextEmptyProperties.Name = "TextEmptyProperties";
            this.TextEmptyProperties.Padding = new Padding(3);
            this.TextEmptyProperties.Size = new System.Drawing.Size(332, 65);
            this.TextEmptyProperties.TabIndex = 0;
            this.TextEmptyProperties.Text = "Please select one of the following actions to add to the current section";
            this.TextEmptyProperties.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // ImageElementProperties
            // 
            this.ImageElementProperties.Dock = DockStyle.Top;
            this.ImageElementProperties.Element = null;
            this.ImageElementProperties.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ImageElementProperties.Location = new System.Drawing.Point(0, 480);
            this.ImageElementProperties.Margin = new Padding(4, 3, 4, 3);
            this.ImageElementProperties.Name = "ImageElementProperties";
            this.ImageElementProperties.Padding = new Padding(5);
            this.ImageElementProperties.Size = new System.Drawing.Size(332, 224);
            this.ImageElementProperties.TabIndex = 2;
            this.ImageElementProperties.Visible = false;
            // 
            // TablePropertiesPanel
            // 
            this.TablePropertiesPanel.Controls.Add(this.TableProperties);
            this.TablePropertiesPanel.Dock = DockStyle.Top;
            this.TablePropertiesPanel.Location = new System.Drawing.Point(0, 704);
            this.TablePropertiesPanel.Name = "TablePropertiesPanel";
            this.TablePropertiesPanel.Padding = new Padding(5);
            this.TablePropertiesPanel.Size = new System.Drawing.Size(332, 257);
            this.TablePropertiesPanel.TabIndex = 5;
            this.TablePropertiesPanel.Visible = false;
            // 
            // TableProperties
            // 
            this.TableProperties.Appearance = TabAppearance.FlatButtons;
            this.TableProperties.Controls.Add(this.PageTableProperties);
            this.TableProperties.Controls.Add(this.PageCells);
            this.TableProperties.Dock = DockStyle.Fill;
            this.TableProperties.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TableProperties.HotTrack = true;
            this.TableProperties.Location = new System.Drawing.Point(5, 5);
            this.TableProperties.Multiline = true;
            this.TableProperties.Name = "TableProperties";
            this.TableProperties.Padding = new System.Drawing.Point(0, 0);
            this.TableProperties.SelectedIndex = 0;
            this.TableProperties.Size = new System.Drawing.Size(322, 247);
            this.TableProperties.TabIndex = 5;
            // 
            // PageTableProperties
            // 
            this.PageTableProperties.BackColor = System.Drawing.SystemColors.Control;
            this.PageTableProperties.Controls.Add(this.TableElementProperties);
            this.PageTableProperties.Location = new System.Drawing.Point(4, 27);
            this.PageTableProperties.Margin = new Padding(0);
            this.PageTableProperties.Name = "PageTableProperties";
            this.PageTableProperties.Size = new System.Drawing.Size(314, 216);
            this.PageTableProperties.TabIndex = 0;
            this.PageTableProperties.Text = "Table";
            // 
            // TableElementProperties
            // 
            this.TableElementProperties.CompactMode = true;
            this.TableElementProperties.Dock = DockStyle.Fill;
            this.TableElementProperties.Element = null;
            this.TableElementProperties.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TableElementProperties.Location = new System.Drawing.Point(0, 0);
            this.TableElementProperties.Margin = new Padding(4, 3, 4, 3);
            this.TableElementProperties.Name = "TableElementProperties";
            this.TableElementProperties.Size = new System.Drawing.Size(314, 216);
            this.TableElementProperties.TabIndex = 4;
            // 
            // PageCells
            // 
            this.PageCells.BackColor = System.Drawing.SystemColors.Control;
            this.PageCells.Controls.Add(this.TableCellProperties);
            this.PageCells.Location = new System.Drawing.Point(4, 27);
            this.PageCells.Margin = new Padding(0);
            this.PageCells.Name = "PageCells";
            this.PageCells.Size = new System.Drawing.Size(132, 216);
            this.PageCells.TabIndex = 1;
            this.PageCells.Text = "Cells";
            // 
            // TableCellProperties
            // 
            this.TableCellProperties.Dock = DockStyle.Fill;
            this.TableCellProperties.Element = null;
            this.TableCellProperties.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.TableCellProperties.Location = new System.Drawing.Point(0, 0);
            this.TableCellProperties.Margin = new Padding(4, 3, 4, 3);
            this.TableCellProperties.Name = "TableCellProperties";
            this.TableCellProperties.Padding = new Padding(1);
            this.TableCellProperties.Size = new System.Drawing.Size(132, 216);
            this.TableCellProperties.TabIndex = 0;
            // 
            // PropertiesView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Caption = "Properties";
            this.Name = "PropertiesView";
            this.Size = new System.Drawing.Size(332, 866);
            this.ClickOpenDialog += new EventHandler(this.PropertiesView_ClickOpenDialog);
            this.AreaControls.ResumeLayout(false);
            this.EmptyProperties.ResumeLayout(false);
            this.EmptyProperties.PerformLayout();
            this.TablePropertiesPanel.ResumeLayout(false);
            this.TableProperties.ResumeLayout(false);
            this.PageTableProperties.ResumeLayout(false);
            this.PageCells.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
