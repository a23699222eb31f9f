/*
 * Edits one ImageDocumentElement: its name, image path, width percentage and alignment. Assigning
 * Element subscribes to the element's Changed event and copies its values into the controls, and
 * edits in the controls write straight back to the element. Each control change handler has an
 * EventSuspensionScope, so values pushed into the controls during a refresh are not written back.
 * The image path is committed only on validation. There ImagePropertyHandler.EnsureImageImported
 * either yields an error for the ErrorProvider or a path that is stored on the element and shown
 * in the preview.
 */
using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.DocComposer.UI.Utils;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    public class ImageElementProperties : UserControl
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(ImageElementProperties));

        [Browsable(false)]
        public ImageDocumentElement Element
        {
            get { return _element; }
            set
            {
                // Reassigning the same element still refreshes the controls, so setting Element
                // again acts as a reload.
                if (ReferenceEquals(_element, value))
                {
                    RefreshFromElement();
                    return;
                }
                // Unsubscribes from the old element before replacing it, so that element stops
                // refreshing this panel.
                UnwireEvents();
                _element = value;
                WireEvents();
                RefreshFromElement();
            }
        }

        /// <summary>
        /// Each scope is built from an attach/detach pair in InitializeSuspensionScopes and used
        /// through Suspend() in using blocks around code that sets control values.
        /// </summary>
        private EventSuspensionScope _checkImageAlignLeftSuspensionScope;
        private EventSuspensionScope _checkImageAlignCenterSuspensionScope;
        private EventSuspensionScope _checkImageAlignRightSuspensionScope;
        private EventSuspensionScope _textNameValueChangedSuspensionScope;
        private EventSuspensionScope _numericPercentWidthValueChangedSuspensionScope;
        private ImageDocumentElement _element;
        private ErrorProvider _errorProvider;
        private Controls.PropertyHandlers.ImagePropertyHandler _imagePropertyHandler;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                UnwireEvents();
                _element = null;
                // Handler and ErrorProvider are created in the constructor, so they exist here;
                // fields are nulled after disposal.
                _imagePropertyHandler.Dispose();
                _imagePropertyHandler = null;
                _errorProvider.Dispose();
                _errorProvider = null;
                components?.Dispose();
            }
            base.Dispose(disposing);
        }

        private void WireEvents()
        {
            if (_element == null) { return; }
            _element.Changed += Element_Changed;
        }

        private void UnwireEvents()
        {
            if (_element == null) { return; }
            _element.Changed -= Element_Changed;
        }

        public ImageElementProperties()
        {
            InitializeComponent();
            InitializeSuspensionScopes();
            _errorProvider = new ErrorProvider();
            // The handler is bound to TextImagePath, so GetAbsoluteImagePath and
            // EnsureImageImported work from that text box's current text.
            _imagePropertyHandler = new Controls.PropertyHandlers.ImagePropertyHandler(TextImagePath);
        }

        private void InitializeSuspensionScopes()
        {
            _checkImageAlignLeftSuspensionScope = EventSuspensionScope.Create(() => CheckImageAlignLeft.CheckedChanged += CheckImageAlignLeft_CheckedChanged, () => CheckImageAlignLeft.CheckedChanged -= CheckImageAlignLeft_CheckedChanged);
            _checkImageAlignCenterSuspensionScope = EventSuspensionScope.Create(() => CheckImageAlignCenter.CheckedChanged += CheckImageAlignCenter_CheckedChanged, () => CheckImageAlignCenter.CheckedChanged -= CheckImageAlignCenter_CheckedChanged);
            _checkImageAlignRightSuspensionScope = EventSuspensionScope.Create(() => CheckImageAlignRight.CheckedChanged += CheckImageAlignRight_CheckedChanged, () => CheckImageAlignRight.CheckedChanged -= CheckImageAlignRight_CheckedChanged);
            _textNameValueChangedSuspensionScope = EventSuspensionScope.Create(() => TextName.TextChanged += TextName_TextChanged, () => TextName.TextChanged -= TextName_TextChanged);
            _numericPercentWidthValueChangedSuspensionScope = EventSuspensionScope.Create(() => NumericPercentWidth.ValueChanged += NumericPercentWidth_ValueChanged, () => NumericPercentWidth.ValueChanged -= NumericPercentWidth_ValueChanged);
        }

        public void SetFocus()
        {
            this.SafeInvoke(() =>
            {
                // Skips focusing when the text box cannot take focus, for example while hidden or
                // disabled.
                if (!TextImagePath.CanFocus) { return; }
                TextImagePath.Focus();
                // Puts the caret at the end so the tail of a long path is visible.
                TextImagePath.Select(TextImagePath.Text.Length, 0);
                TextImagePath.ScrollToCaret();
            }, true);
        }

        private void AlignCurrentElement(HorizontalAlignment alignment)
        {
            try
            {
                if (_element == null) { return; }
                _element.ImageAlignment = alignment;
                // Re-syncs the check boxes so they act like radio buttons. Clicking Center while
                // Left is set checks Center, sets the alignment, then clears all three and
                // re-checks Center. Clicking the already-checked box unchecks it, which raises the
                // handler again; the setter ignores the unchanged value and this refresh re-checks
                // it.
                RefreshAlignmentControls();
            }
            catch (Exception ex)
            {
                // Errors are logged and shown to the user, not rethrown.
                _logger.LogError(ex, "[{name}], Error aligning {alignment}", nameof(AlignCurrentElement), alignment.ToString());
                MessageBox.Show($@"Error aligning {alignment}.{Environment.NewLine}{Environment.NewLine}{ex.Message}", 
                    "Align", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void RefreshFromElement()
        {
            if (_element == null) { return; }
            _errorProvider.Clear();

            // Suspended so assigning Text and Value does not write back into the element.
            // NumericPercentWidth.Value must lie between its Minimum of 5 and its default Maximum
            // of 100, or NumericUpDown throws.
            using (_textNameValueChangedSuspensionScope.Suspend())
            using (_numericPercentWidthValueChangedSuspensionScope.Suspend())
            {
                TextName.Text = _element.ElementName;
                NumericPercentWidth.Value = _element.WidthPercentage;
                // Needs no suspension, since this box reacts to Validating rather than
                // TextChanged.
                TextImagePath.Text = _element.ImagePath;
                RefreshAlignmentControls();
                RefreshPreviewImage();
            }
        }

        private void RefreshAlignmentControls()
        {
            if (_element == null) { return; }

            using (_checkImageAlignLeftSuspensionScope.Suspend())
            using (_checkImageAlignCenterSuspensionScope.Suspend())
            using (_checkImageAlignRightSuspensionScope.Suspend())
            {
                // Clears all three first so that only the box matching the current alignment ends
                // up checked.
                CheckImageAlignLeft.Checked = false;
                CheckImageAlignCenter.Checked = false;
                CheckImageAlignRight.Checked = false;

                switch (_element.ImageAlignment)
                {
                    case HorizontalAlignment.Left:
                        CheckImageAlignLeft.Checked = true;
                        break;
                    case HorizontalAlignment.Center:
                        CheckImageAlignCenter.Checked = true;
                        break;
                    case HorizontalAlignment.Right:
                        CheckImageAlignRight.Checked = true;
                        break;
                }
            }
        }

        private void RefreshPreviewImage()
        {
            // Reads the path from the text box through the handler, not from the element.
            var absolutePath = _imagePropertyHandler.GetAbsoluteImagePath();
            if (string.IsNullOrEmpty(absolutePath) || !File.Exists(absolutePath))
            {
                ImagePreview.Image = null;
                return;
            }
            ImagePreview.ImageLocation = absolutePath;
        }

        private void Element_Changed(object sender, EventArgs e)
        {
            RefreshFromElement();
            SetFocus();
        }

        private void TextName_TextChanged(object sender, EventArgs e)
        {
            _element.ElementName = TextName.Text;
        }

        private void TextImagePath_Validating(object sender, CancelEventArgs e)
        {
            // Mono validates every child when the form closes, also this panel while it has no element.
            if (_element == null) { return; }
            _errorProvider.SetError(TextImagePath, string.Empty);
            var result = _imagePropertyHandler.EnsureImageImported();
            if (!result.Success)
            {
                _errorProvider.SetError(TextImagePath, result.Message);
                return;
            }
            // On success result.Message holds the resolved path. It replaces the typed text and
            // becomes the element's ImagePath, which reloads the element's image.
            TextImagePath.Text = result.Message;
            _element.ImagePath = TextImagePath.Text;
            RefreshPreviewImage();
        }

        private void BtnImage_Click(object sender, EventArgs e)
        {
            // Opens in the application file's folder, or in its root when GetDirectoryName returns
            // null, as it does for a root path.
            var openFileDialog = new OpenFileDialog
            {
                Filter = "Image Files|*.jpg;*.jpeg;*.png;*.bmp;*.gif",
                Title = "Select an image",
                InitialDirectory = Path.GetDirectoryName(ComposerDialog.DocumentProperties.ApplicationFileName)
                    ?? Path.GetPathRoot(ComposerDialog.DocumentProperties.ApplicationFileName),
            };
            if (openFileDialog.ShowDialog(this) == DialogResult.OK)
            {
                TextImagePath.Text = openFileDialog.FileName;
                // ValidateChildren raises TextImagePath_Validating, which commits the chosen file.
                ValidateChildren();
            }
        }

        private void NumericPercentWidth_ValueChanged(object sender, EventArgs e)
        {
            // The setter reloads the element's image at the new percentage.
            _element.WidthPercentage = (int)NumericPercentWidth.Value;
        }

        private void CheckImageAlignLeft_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentElement(HorizontalAlignment.Left);
        }

        private void CheckImageAlignCenter_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentElement(HorizontalAlignment.Center);
        }

        private void CheckImageAlignRight_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentElement(HorizontalAlignment.Right);
        }

        private IContainer components;
        private Panel panel1;
        private TextBox TextName;
        private Label LabelName;
        private Label label2;
        private Label label1;
        private Button BtnImage;
        private TextBox TextImagePath;
        private NumericUpDown NumericPercentWidth;
        private BorderedPanel PanelPreview;
        private PictureBox ImagePreview;
        private ToolTip ToolTip;
        private CheckBox CheckImageAlignRight;
        private CheckBox CheckImageAlignCenter;
        private CheckBox CheckImageAlignLeft;

        private void InitializeComponent()
        {
            components = new Container();
            panel1 = new Panel();
            CheckImageAlignRight = new CheckBox();
            CheckImageAlignCenter = new CheckBox();
            CheckImageAlignLeft = new CheckBox();
            NumericPercentWidth = new NumericUpDown();
            BtnImage = new Button();
            TextImagePath = new TextBox();
            label2 = new Label();
            label1 = new Label();
            TextName = new TextBox();
            LabelName = new Label();
            PanelPreview = new BorderedPanel();
            ImagePreview = new PictureBox();
            ToolTip = new ToolTip(components);
            panel1.SuspendLayout();
            ((ISupportInitialize)NumericPercentWidth).BeginInit();
            PanelPreview.SuspendLayout();
            ((ISupportInitialize)ImagePreview).BeginInit();
            SuspendLayout();
            // 
            // panel1
            // 
            panel1.Controls.Add(CheckImageAlignRight);
            panel1.Controls.Add(CheckImageAlignCenter);
            panel1.Controls.Add(CheckImageAlignLeft);
            panel1.Controls.Add(NumericPercentWidth);
            panel1.Controls.Add(BtnImage);
            panel1.Controls.Add(TextImagePath);
            panel1.Controls.Add(label2);
            panel1.Controls.Add(label1);
            panel1.Controls.Add(TextName);
            panel1.Controls.Add(LabelName);
            panel1.Dock = DockStyle.Top;
            panel1.Location = new Point(0, 0);
            panel1.Margin = new Padding(4, 3, 4, 3);
            panel1.Name = "panel1";
            panel1.Size = new Size(324, 186);
            panel1.TabIndex = 1;
            // 
            // CheckImageAlignRight
            // 
            CheckImageAlignRight.Appearance = Appearance.Button;
            CheckImageAlignRight.Cursor = Cursors.Hand;
            CheckImageAlignRight.Image = Properties.Resources.AlignRight;
            CheckImageAlignRight.Location = new Point(81, 140);
            CheckImageAlignRight.Name = "CheckImageAlignRight";
            CheckImageAlignRight.Size = new Size(39, 38);
            CheckImageAlignRight.TabIndex = 32;
            CheckImageAlignRight.UseVisualStyleBackColor = true;
            CheckImageAlignRight.CheckedChanged += CheckImageAlignRight_CheckedChanged;
            // 
            // CheckImageAlignCenter
            // 
            CheckImageAlignCenter.Appearance = Appearance.Button;
            CheckImageAlignCenter.Cursor = Cursors.Hand;
            CheckImageAlignCenter.Image = Properties.Resources.AlignCenter;
            CheckImageAlignCenter.Location = new Point(43, 140);
            CheckImageAlignCenter.Name = "CheckImageAlignCenter";
            CheckImageAlignCenter.Size = new Size(39, 38);
            CheckImageAlignCenter.TabIndex = 31;
            CheckImageAlignCenter.UseVisualStyleBackColor = true;
            CheckImageAlignCenter.CheckedChanged += CheckImageAlignCenter_CheckedChanged;
            // 
            // CheckImageAlignLeft
            // 
            CheckImageAlignLeft.Appearance = Appearance.Button;
            CheckImageAlignLeft.Cursor = Cursors.Hand;
            CheckImageAlignLeft.Image = Properties.Resources.AlignLeft;
            CheckImageAlignLeft.Location = new Point(5, 140);
            CheckImageAlignLeft.Name = "CheckImageAlignLeft";
            CheckImageAlignLeft.Size = new Size(39, 38);
            CheckImageAlignLeft.TabIndex = 30;
            CheckImageAlignLeft.UseVisualStyleBackColor = true;
            CheckImageAlignLeft.CheckedChanged += CheckImageAlignLeft_CheckedChanged;
            // 
            // NumericPercentWidth
            // 
            NumericPercentWidth.BorderStyle = BorderStyle.FixedSingle;
            NumericPercentWidth.Location = new Point(5, 111);
            NumericPercentWidth.Margin = new Padding(4, 3, 4, 3);
            NumericPercentWidth.Minimum = new decimal(new int[] { 5, 0, 0, 0 });
            NumericPercentWidth.Name = "NumericPercentWidth";
            NumericPercentWidth.Size = new Size(79, 23);
            NumericPercentWidth.TabIndex = 3;
            NumericPercentWidth.Value = new decimal(new int[] { 5, 0, 0, 0 });
            NumericPercentWidth.ValueChanged += NumericPercentWidth_ValueChanged;
            // 
            // BtnImage
            // 
            BtnImage.BackColor = Color.WhiteSmoke;
            BtnImage.Location = new Point(269, 66);
            BtnImage.Margin = new Padding(4, 3, 4, 3);
            BtnImage.Name = "BtnImage";
            BtnImage.Size = new Size(28, 27);
            BtnImage.TabIndex = 2;
            BtnImage.Text = "...";
            BtnImage.UseVisualStyleBackColor = false;
            BtnImage.Click += BtnImage_Click;
            // 
            // TextImagePath
            // 
            TextImagePath.BorderStyle = BorderStyle.FixedSingle;
            TextImagePath.Location = new Point(5, 67);
            TextImagePath.Margin = new Padding(4, 3, 4, 3);
            TextImagePath.Name = "TextImagePath";
            TextImagePath.Size = new Size(262, 23);
            TextImagePath.TabIndex = 1;
            TextImagePath.Validating += TextImagePath_Validating;
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Location = new Point(5, 93);
            label2.Margin = new Padding(5, 0, 5, 0);
            label2.Name = "label2";
            label2.Size = new Size(85, 15);
            label2.TabIndex = 21;
            label2.Text = "Percent Width:";
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new Point(5, 49);
            label1.Margin = new Padding(5, 0, 5, 0);
            label1.Name = "label1";
            label1.Size = new Size(43, 15);
            label1.TabIndex = 20;
            label1.Text = "Image:";
            // 
            // TextName
            // 
            TextName.BorderStyle = BorderStyle.FixedSingle;
            TextName.Location = new Point(5, 22);
            TextName.Margin = new Padding(4, 3, 4, 3);
            TextName.Name = "TextName";
            TextName.Size = new Size(262, 23);
            TextName.TabIndex = 0;
            TextName.TextChanged += TextName_TextChanged;
            // 
            // LabelName
            // 
            LabelName.AutoSize = true;
            LabelName.Location = new Point(5, 4);
            LabelName.Margin = new Padding(5, 0, 5, 0);
            LabelName.Name = "LabelName";
            LabelName.Size = new Size(42, 15);
            LabelName.TabIndex = 12;
            LabelName.Text = "Name:";
            // 
            // PanelPreview
            // 
            PanelPreview.BorderColor = Color.Gainsboro;
            PanelPreview.BorderThickness = 1;
            PanelPreview.Controls.Add(ImagePreview);
            PanelPreview.Dock = DockStyle.Top;
            PanelPreview.Location = new Point(0, 186);
            PanelPreview.Margin = new Padding(4, 3, 4, 3);
            PanelPreview.Name = "PanelPreview";
            PanelPreview.Padding = new Padding(4, 3, 4, 3);
            PanelPreview.Size = new Size(324, 148);
            PanelPreview.TabIndex = 2;
            // 
            // ImagePreview
            // 
            ImagePreview.BorderStyle = BorderStyle.FixedSingle;
            ImagePreview.Dock = DockStyle.Fill;
            ImagePreview.Location = new Point(4, 3);
            ImagePreview.Margin = new Padding(4, 3, 4, 3);
            ImagePreview.Name = "ImagePreview";
            ImagePreview.Size = new Size(316, 142);
            ImagePreview.SizeMode = PictureBoxSizeMode.Zoom;
            ImagePreview.TabIndex = 3;
            ImagePreview.TabStop = false;
            // 
            // ToolTip
            // 
            ToolTip.IsBalloon = true;
            // 
            // ImageElementProperties
            // 
            AutoScaleDimensions = new SizeF(7F, 15F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(PanelPreview);
            Controls.Add(panel1);
            Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            Margin = new Padding(4, 3, 4, 3);
            Name = "ImageElementProperties";
            Size = new Size(324, 339);
            panel1.ResumeLayout(false);
            panel1.PerformLayout();
            ((ISupportInitialize)NumericPercentWidth).EndInit();
            PanelPreview.ResumeLayout(false);
            ((ISupportInitialize)ImagePreview).EndInit();
            ResumeLayout(false);
        }
    }
}
