/*
 * Produces PDF output. Document building and data binding are delegated to a
 * QWDocumentWordProcessor, and on export its Word document is converted with the Syncfusion
 * DocToPDFConverter. The owned Word processor is created in the constructor and released on
 * Dispose, after which BindToData and ExportTo throw ObjectDisposedException. Both steps are timed
 * through ExecutionTimer and return this for chaining.
 */
using System;
using Syncfusion.DocIO.DLS;
using PELTENOR.Logging;
using Syncfusion.DocToPDFConverter;

namespace PELTENOR.DocComposer
{
    public class QWDocumentPdfProcessor : IQWDocumentProcessor, IDisposable
    {
        private static readonly QWLogger _TimingLogger = new QWLogger(typeof(QWDocumentPdfProcessor), true);

        private QWDocumentWordProcessor? _wordDocumentProcessor;
        private bool _disposed = false;

        /// <summary>
        /// Calling ModuleInitializer runs its static constructor, which registers the Syncfusion
        /// license before any processor is created.
        /// </summary>
        static QWDocumentPdfProcessor()
        {
            ModuleInitializer.Initialize();
        }

        public QWDocumentPdfProcessor(QWDocument qwDocument)
        {
            if (qwDocument == null)
                throw new ArgumentNullException(nameof(qwDocument));
            _wordDocumentProcessor = new QWDocumentWordProcessor(qwDocument);
        }

        /// <summary>
        /// A null, empty or whitespace path is reported as ArgumentNullException before anything is
        /// passed to the Word processor.
        /// </summary>
        public QWDocumentPdfProcessor(string filePath)
        {
            if (string.IsNullOrWhiteSpace(filePath))
                throw new ArgumentNullException(nameof(filePath));
            _wordDocumentProcessor = new QWDocumentWordProcessor(filePath);
        }

        private void EnsureNotDisposed()
        {
            if (_disposed)
                throw new ObjectDisposedException("QWDocumentPdfProcessor is already disposed");
        }

        public IQWDocumentProcessor BindToData(QWApplicationData data)
        {
            return new ExecutionTimer(_TimingLogger, nameof(BindToData)).Using(logger =>
            {
                EnsureNotDisposed();
                _wordDocumentProcessor!.BindToData(data);
                return this;
            }
            );
        }

        public IQWDocumentProcessor ExportTo(string filePath)
        {
            return new ExecutionTimer(_TimingLogger, nameof(ExportTo)).Using(logger =>
            {
                logger.Log("Exporting to: {filePath}", filePath);
                EnsureNotDisposed();
                // The converter reads the Word processor's current WordDocument. Both the
                // converter and the PDF document are disposed once the file is saved.
                using (var converter = new DocToPDFConverter())
                {
                    using (var pdfDocument = converter.ConvertToPDF(_wordDocumentProcessor!.WordDocument!))
                    {
                        pdfDocument.Save(filePath);
                    }
                }
                return this;
            }
            );
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    if (_wordDocumentProcessor != null)
                    {
                        _wordDocumentProcessor.Dispose();
                        _wordDocumentProcessor = null;
                    }
                }
                _disposed = true;
            }
        }

        /// <summary>
        /// The finalizer only marks the object as disposed. The Word processor is released only
        /// through an explicit Dispose call.
        /// </summary>
        ~QWDocumentPdfProcessor()
        {
            Dispose(false);
        }
    }
}
