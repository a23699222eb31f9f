/*
 * Resolves image paths that a document stores relative to its application file, and loads images
 * scaled for placement. The constructor trims both paths once. The absolute source path and a
 * target path are computed lazily and cached on first use. LoadImageNoLock copies the file into
 * memory with shared access, shrinks it to a width budget built from a percentage, a maximum width
 * and padding, and returns a new PNG-encoded image. GetApplicationDirectory is also used by
 * QWDocumentProcessorFactory to resolve template paths.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using PELTENOR.Logging;

namespace PELTENOR.DocComposer
{
    public class QWDocumentImageHandler
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(QWDocumentImageHandler));
        private readonly string _imagePath;
        private readonly string _applicationFileName;
        private string? _absoluteImagePath;
        private string? _imageTargetPath;
        /// <summary>
        /// The ?? operator caches any non-null result, including the empty string returned for a
        /// missing directory. Only a null result is computed again on the next read.
        /// </summary>
        public string ImageTargetPath => _imageTargetPath ?? (_imageTargetPath = GetImageTargetPath());
        public string AbsoluteImagePath => _absoluteImagePath ?? (_absoluteImagePath = GetAbsoluteImagePath());
        public string ImagePath => _imagePath;
        public string ApplicationFileName => _applicationFileName;

        public QWDocumentImageHandler(string imagePath, string applicationFileName)
        {
            _imagePath = imagePath?.Trim();
            _applicationFileName = applicationFileName?.Trim();
        }

        /// <summary>
        /// Rooted or empty paths are returned unchanged. A relative path is joined to the
        /// application file's directory: an application file in C:\apps with image "img\logo.png"
        /// gives C:\apps\img\logo.png. If that directory does not exist, the result is an empty
        /// string.
        /// </summary>
        private string? GetAbsoluteImagePath()
        {
            var imagePath = ImagePath;
            if (string.IsNullOrEmpty(imagePath) || Path.IsPathRooted(imagePath))
                return imagePath;

            // get directory of application file
            var appFile = ApplicationFileName;
            var appDir = GetApplicationDirectory(appFile);
            if (!Directory.Exists(appDir))
                return string.Empty;

            return Path.Combine(appDir, imagePath);
        }

        /// <summary>
        /// The directory of the application file. A bare file name, whose directory is empty, is
        /// taken from the current directory, where it is opened from.
        /// </summary>
        internal static string? GetApplicationDirectory(string? appFile)
        {
            // GetDirectoryName returns null for a root or a null path, so the root is tried next.
            // A null appFile stays null through both calls and is returned as null, which
            // Directory.Exists treats as missing.
            var appDir = Path.GetDirectoryName(appFile) ?? Path.GetPathRoot(appFile);
            if (appDir?.Length == 0)
                appDir = Path.GetDirectoryName(Path.GetFullPath(appFile!));
            return appDir;
        }

        /// <summary>
        /// Unlike the absolute path, this keeps only the file name of ImagePath and drops any
        /// folders, so "img\logo.png" becomes the application directory plus "logo.png".
        /// </summary>
        private string? GetImageTargetPath()
        {
            if (string.IsNullOrEmpty(ImagePath))
                return string.Empty;

            // get directory of application file
            var appFile = ApplicationFileName;
            var appDir = GetApplicationDirectory(appFile);
            if (!Directory.Exists(appDir))
                return string.Empty;

            var imageFileName = Path.GetFileName(ImagePath);
            return Path.Combine(appDir, imageFileName);
        }

        public Image? LoadImageNoLock(int widthPercentage = 100, int maxWidth = 0, int imagePadding = 2)
        {
            // Returns null instead of throwing when the path is unresolved or the file is missing.
            // A file that is not a readable image still makes Image.FromStream throw.
            if (string.IsNullOrEmpty(AbsoluteImagePath) ||
                !File.Exists(AbsoluteImagePath))
            {
                return null;
            }

            // The percentage is clamped to 1..100, so 0 acts as 1 percent and 150 acts as 100.
            widthPercentage = Math.Max(1, Math.Min(100, widthPercentage));

            // ReadWrite sharing lets the file open even while another process has it open for
            // writing. Decoding then works from the in-memory copy.
            using (var fileStream = new FileStream(
                AbsoluteImagePath,
                FileMode.Open,
                FileAccess.Read,
                FileShare.ReadWrite))
            {
                using (var memoryStream = new MemoryStream())
                {
                    fileStream.CopyTo(memoryStream);
                    memoryStream.Position = 0;

                    using (var tempImage = Image.FromStream(memoryStream))
                    {
                        // Calculate new dimensions if needed
                        int newWidth = tempImage.Width;
                        int newHeight = tempImage.Height;
                        // Example with maxWidth 600, widthPercentage 50 and padding 2: the budget
                        // becomes 300 - 4 = 296, and an 800x400 image is scaled to 296x148. If the
                        // budget falls below 1, for instance maxWidth 4 at 50 percent gives 2 - 4
                        // = -2, the next branch recomputes it from the image width instead.
                        if (maxWidth > 0 && widthPercentage < 100)
                        {
                            maxWidth = (int)(maxWidth * (widthPercentage / 100.0)) - (imagePadding * 2);
                        }
                        // With no usable maxWidth, the image's own width is the base: an 800-pixel
                        // image at 50 percent with padding 2 gives 396.
                        if (maxWidth < 1 && widthPercentage < 100)
                        {
                            maxWidth = (int)(newWidth * (widthPercentage / 100.0)) - (imagePadding * 2);
                        }
                        // At 100 percent with no maxWidth, the budget equals the image width and
                        // nothing is resized. An image narrower than the budget is never enlarged.
                        maxWidth = maxWidth > 0 ? maxWidth : newWidth;
                        if (newWidth > maxWidth)
                        {
                            newWidth = maxWidth;
                            newHeight = (int)(tempImage.Height * ((float)newWidth / tempImage.Width));
                        }

                        if (newWidth < 1)
                        {
                            _logger.LogDebug("[{name}] Calculated newWidth < 1, adjusting to 1.", nameof(LoadImageNoLock));
                            newWidth = 1;
                        }
                        if (newHeight < 1)
                        {
                            _logger.LogDebug("[{name}] Calculated newHeight < 1, adjusting to 1.", nameof(LoadImageNoLock));
                            newHeight = 1;
                        }

                        // The image is always redrawn onto a 32-bit ARGB bitmap and re-encoded as
                        // PNG, even when its size is unchanged.
                        using (Bitmap resizedImage = new Bitmap(newWidth, newHeight, PixelFormat.Format32bppArgb))
                        {
                            using (Graphics graphics = Graphics.FromImage(resizedImage))
                            {
                                graphics.CompositingMode = CompositingMode.SourceOver;
                                graphics.CompositingQuality = CompositingQuality.HighQuality;
                                graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
                                graphics.SmoothingMode = SmoothingMode.HighQuality;
                                graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;

                                graphics.DrawImage(tempImage,
                                    new Rectangle(0, 0, newWidth, newHeight),
                                    new Rectangle(0, 0, tempImage.Width, tempImage.Height),
                                    GraphicsUnit.Pixel);
                            }

                            // Convert the resized image into a memory stream
                            using (var imageMemStream = new MemoryStream())
                            {
                                resizedImage.Save(imageMemStream, ImageFormat.Png);
                                imageMemStream.Position = 0;
                                // Create a new Image from the image stream and clone it
                                using (var newImg = Image.FromStream(imageMemStream))
                                {
                                    // The caller receives a clone and owns it. The decoded image,
                                    // the bitmaps and all streams are disposed as the using blocks
                                    // exit.
                                    return (Image)newImg.Clone();
                                }
                            }
                        }
                    }
                }
            }
        }
    }
}
