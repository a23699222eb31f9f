/*
 * Shows one block of text in a docked read-only box and makes that box behave as the element
 * itself. Mouse, click and focus events on the box are passed on to the element. Changes to the
 * box's text or look are reported as property changes, and the element's height follows the box's
 * automatic height. Double-clicking opens the edit dialog, and a change is signalled after every
 * edit.
 */
using PELTENOR.DocComposer.UI.Controls;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Document element that shows one block of text (tokens included) in a read-only box that
    /// grows with its lines.
    /// </summary>
    public class TextDocumentElement : BaseDocumentElement
    {
        public TextDocumentElement()
        {
            InitializeComponent();
            WireEvents();
        }

        private void WireEvents()
        {
            TextElement.MouseEnter += (s, e) => OnMouseEnter(e);
            TextElement.MouseLeave += (s, e) => OnMouseLeave(e);
            TextElement.Click += (s, e) => OnClick(e);
            TextElement.DoubleClick += (s, e) => OnDoubleClick(e);
            TextElement.Enter += (s, e) => IsActive = true;
            // Text, font, alignment and colours make up the element, so each change is reported.
            TextElement.TextChanged += (s, e) => OnPropertyChanged(nameof(TextElement));
            TextElement.FontChanged += (s, e) => OnPropertyChanged(nameof(TextElement));
            TextElement.TextAlignChanged += (s, e) => OnPropertyChanged(nameof(TextElement));
            TextElement.ForeColorChanged += (s, e) => OnPropertyChanged(nameof(TextElement));
            TextElement.BackColorChanged += (s, e) => OnPropertyChanged(nameof(TextElement));
            // Adds the container's vertical padding to the box's new height: for example, a new
            // height of 40 with a vertical padding of 6 makes the element 46 high.
            TextElement.AutoSizeHeightChanged += (s, e) => Height = e.NewHeight + ElementContainer.Padding.Vertical;
        }

        public override void OpenEditDialog()
        {
            using (var dialog = new AddEditTextElementDialog(this))
            {
                dialog.ShowDialog(this);
            }
            // Runs whatever the dialog returned, so a cancelled edit is also reported as a change.
            OnChange();
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            OpenEditDialog();
        }

        private IContainer components;
        public ReadOnlyTextBoxWithoutCaret TextElement;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                components?.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            TextElement = new ReadOnlyTextBoxWithoutCaret();
            ElementContainer.SuspendLayout();
            SuspendLayout();
            // 
            // ElementContainer
            // 
            ElementContainer.Controls.Add(TextElement);
            ElementContainer.Size = new Size(265, 29);
            // 
            // TextElement
            // 
            TextElement.BackColor = Color.White;
            TextElement.BorderStyle = BorderStyle.None;
            TextElement.Cursor = Cursors.Hand;
            TextElement.Dock = DockStyle.Fill;
            TextElement.Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
            TextElement.Location = new Point(3, 3);
            TextElement.Name = "TextElement";
            TextElement.Size = new Size(259, 23);
            TextElement.TabIndex = 0;
            TextElement.TabStop = false;
            // 
            // TextDocumentElement
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Name = "TextDocumentElement";
            Size = new Size(265, 29);
            ElementContainer.ResumeLayout(false);
            ElementContainer.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
