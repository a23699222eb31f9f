/*
 * Shows one image as a document element: a PictureBox inside the base class's ElementContainer,
 * scaled against the container width and placed left, center or right. Setting ImagePath or
 * WidthPercentage, or resizing the control, runs LoadImage. LoadImage asks QWDocumentImageHandler
 * for a scaled image, sizes the picture box and the element's height to fit, swaps out the
 * previous image and reapplies alignment. Mouse and click events from the picture box and the
 * container are re-raised on the element itself, and a double click opens the edit dialog.
 * Handlers wired in the constructor are removed again on dispose.
 */
using PELTENOR.DocComposer.UI.Controls;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    public class ImageDocumentElement : BaseDocumentElement
    {
        /// <summary>
        /// Nonzero while LoadImage runs. LoadImage sets Height, which raises OnResize and calls
        /// LoadImage again, so this flag turns that nested call into an immediate return instead of
        /// a recursion.
        /// </summary>
        private int _loadingGuard;
        public ImageDocumentElement()
        {
            // Must run before WireEvents, because WireEvents subscribes to ImageElement and
            // InitializeComponent creates it.
            InitializeComponent();
            WireEvents();
        }

        [Browsable(true)]
        [Category("Appearance")]
        public HorizontalAlignment ImageAlignment
        {
            get { return _imageAlignment; }
            set
            {
                // An unchanged value returns early, so nothing is repositioned and no
                // PropertyChanged is raised.
                if (_imageAlignment == value) { return; }
                _imageAlignment = value;
                // Only repositions the existing picture box; the image is not reloaded.
                SetImageAlignment();
                OnPropertyChanged(nameof(ImageAlignment));
            }
        }
        private HorizontalAlignment _imageAlignment;

        [Browsable(true)]
        [Category("Appearance")]
        public int WidthPercentage
        {
            get { return widthPercentage; }
            set
            {
                if (widthPercentage == value) { return; }
                widthPercentage = value;
                // Reloads because the percentage changes the size of the scaled image the handler
                // returns.
                LoadImage();
                OnPropertyChanged(nameof(WidthPercentage));
            }
        }
        /// <summary>
        /// Starts at 100 and is passed to the image handler together with the parent width and the
        /// padding.
        /// </summary>
        private int widthPercentage = 100;

        public string ImagePath
        {
            get { return _imagePath; }
            set
            {
                if (_imagePath == value) { return; }
                _imagePath = value;
                // A path that is empty or names no existing file leaves the current image in
                // place, because LoadImage returns before loading.
                LoadImage();
                OnPropertyChanged(nameof(ImagePath));
            }
        }
        private string _imagePath;

        /// <summary>
        /// Fixed 4-pixel inset: the top offset and the left or right gap in SetImageAlignment, and
        /// added twice to the element height in LoadImage.
        /// </summary>
        private int ImageBorderPadding
        {
            get { return 4; }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                UnwireEvents();
                components?.Dispose();
            }
            base.Dispose(disposing);
        }

        private void WireEvents()
        {
            ImageElement.MouseEnter += ImageElement_MouseEnter;
            ImageElement.MouseLeave += ImageElement_MouseLeave;
            ImageElement.Click += ImageElement_Click;
            ImageElement.DoubleClick += ImageElement_DoubleClick;

            ElementContainer.MouseEnter += ElementContainer_MouseEnter;
            ElementContainer.MouseLeave += ElementContainer_MouseLeave;
            ElementContainer.Click += ElementContainer_Click;
        }

        private void UnwireEvents()
        {
            ImageElement.MouseEnter -= ImageElement_MouseEnter;
            ImageElement.MouseLeave -= ImageElement_MouseLeave;
            ImageElement.Click -= ImageElement_Click;
            ImageElement.DoubleClick -= ImageElement_DoubleClick;

            ElementContainer.MouseEnter -= ElementContainer_MouseEnter;
            ElementContainer.MouseLeave -= ElementContainer_MouseLeave;
            ElementContainer.Click -= ElementContainer_Click;
        }

        public override void OpenEditDialog()
        {
            // The using block disposes the dialog after it closes, and OnChange runs whatever the
            // dialog result was, since ShowDialog's return value is not checked.
            using (var editImageForm = new AddEditImageElementDialog(this))
            {
                editImageForm.ShowDialog(this);
            }
            OnChange();
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            OpenEditDialog();
        }

        private void LoadImage()
        {
            // Property setters and OnResize can call this before InitializeComponent has created
            // ImageElement.
            if (ImageElement == null) { return; }
            if (string.IsNullOrEmpty(ImagePath) || !File.Exists(ImagePath)) { return; }
            // Exchange stores 1 and returns the old value, so an old value of 1 means a load is
            // already running and this call is skipped. Every path after this point, including the
            // early return inside the try, passes through the finally block that resets the flag.
            if (Interlocked.Exchange(ref _loadingGuard, 1) == 1) { return; }

            try
            {
                var handler = new QWDocumentImageHandler(ImagePath, ComposerDialog.DocumentProperties.ApplicationFileName);
                if (string.IsNullOrEmpty(handler.AbsoluteImagePath)) { return; }

                // Example: a returned image of 200×100 gives the element a Height of 100 + 2×4 =
                // 108.
                var image = handler.LoadImageNoLock(WidthPercentage, ImageElement.Parent.Width, ImageBorderPadding);
                // Changing Height can raise OnResize, which calls back into LoadImage; the guard
                // makes that call a no-op.
                Height = image.Height + (ImageBorderPadding * 2);

                ImageElement.Width = image.Width;
                ImageElement.Height = image.Height;
                // The old image is captured before it is replaced, so the picture box never holds
                // a disposed image. It is disposed only when the handler returned a different
                // instance.
                var previousImage = ImageElement.Image;
                ImageElement.Image = image;
                if (previousImage != null && !ReferenceEquals(previousImage, image)) { previousImage.Dispose(); }
                ImageElement.SizeMode = PictureBoxSizeMode.Zoom;

                // Runs after the width is set, because the center and right positions are computed
                // from ImageElement.Width.
                SetImageAlignment();
                Refresh();
            }
            finally
            {
                Interlocked.Exchange(ref _loadingGuard, 0);
            }
        }

        /// <summary>
        /// Places the picture box within its parent at top offset ImageBorderPadding. With a parent
        /// 265 wide and an image 100 wide, Center gives x = 132 − 50 = 82 (integer division) and
        /// Right gives x = 265 − 100 − 4 = 161.
        /// </summary>
        private void SetImageAlignment()
        {
            var parentControl = ImageElement.Parent;
            switch (ImageAlignment)
            {
                case HorizontalAlignment.Left:
                    ImageElement.Anchor = AnchorStyles.Left;
                    ImageElement.Location = new Point(ImageBorderPadding, ImageBorderPadding);
                    break;
                case HorizontalAlignment.Center:
                    ImageElement.Anchor = AnchorStyles.None;
                    ImageElement.Location = new Point((parentControl.Width / 2) - (ImageElement.Width / 2), ImageBorderPadding);
                    break;
                case HorizontalAlignment.Right:
                    ImageElement.Anchor = AnchorStyles.Right;
                    ImageElement.Location = new Point(parentControl.Width - ImageElement.Width - ImageBorderPadding, ImageBorderPadding);
                    break;
            }
        }

        /// <summary>
        /// Every resize reloads the image so it rescales to the new parent width.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (ImageElement != null)
            {
                LoadImage();
            }
        }

        /// <summary>
        /// These forwarders re-raise container and picture-box clicks and hover as the element's
        /// own events, so the element's subscribers see them wherever the pointer is.
        /// </summary>
        private void ElementContainer_Click(object sender, EventArgs e)
        {
            OnClick(e);
        }

        private void ElementContainer_MouseLeave(object sender, EventArgs e)
        {
            OnMouseLeave(e);
        }

        private void ElementContainer_MouseEnter(object sender, EventArgs e)
        {
            OnMouseEnter(e);
        }

        /// <summary>
        /// Only the picture box forwards DoubleClick; it reaches OnDoubleClick, which opens the
        /// edit dialog.
        /// </summary>
        private void ImageElement_DoubleClick(object sender, EventArgs e)
        {
            OnDoubleClick(e);
        }

        private void ImageElement_Click(object sender, EventArgs e)
        {
            OnClick(e);
        }

        private void ImageElement_MouseLeave(object sender, EventArgs e)
        {
            OnMouseLeave(e);
        }

        private void ImageElement_MouseEnter(object sender, EventArgs e)
        {
            OnMouseEnter(e);
        }

        private IContainer components;
        /// <summary>
        /// LoadImage and SetImageAlignment take widths from this box's Parent, which
        /// InitializeComponent sets by adding it to ElementContainer.
        /// </summary>
        public PictureBox ImageElement;

        private void InitializeComponent()
        {
            ImageElement = new PictureBox();
            ElementContainer.SuspendLayout();
            ((ISupportInitialize)ImageElement).BeginInit();
            SuspendLayout();
            // 
            // ElementContainer
            // 
            ElementContainer.Controls.Add(ImageElement);
            ElementContainer.Size = new Size(265, 73);
            // 
            // ImageElement
            // 
            ImageElement.Location = new Point(4, 5);
            ImageElement.Name = "ImageElement";
            ImageElement.Size = new Size(258, 64);
            ImageElement.SizeMode = PictureBoxSizeMode.Zoom;
            ImageElement.TabIndex = 0;
            ImageElement.TabStop = false;
            // 
            // ImageDocumentElement
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Name = "ImageDocumentElement";
            Size = new Size(265, 73);
            ElementContainer.ResumeLayout(false);
            ((ISupportInitialize)ImageElement).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
