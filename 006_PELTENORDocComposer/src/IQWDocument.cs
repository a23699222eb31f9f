using Syncfusion.DocIO.DLS;
using System.Linq;

namespace PELTENOR.DocComposer
{
	public enum QWDocumentTypes
	{
		QWDocument,
		WordTemplate,
		New = QWDocument,
		Composer = QWDocument,
		Template = WordTemplate,
		Word = WordTemplate,
		Docx = WordTemplate,
		MSWord = WordTemplate
	}

	/// <summary>
	/// Chooses the kind of file the filled template is saved as.
	/// </summary>
	public enum QWDocumentOutputTypes
	{
		Word,
		Pdf,
		PDF = Pdf
	}
	public enum QWDocumentOrientation
	{
		Portrait,
		Landscape
	}

	/// <summary>
	/// Both methods return the processor so calls can be chained.
	/// </summary>
	public interface IQWDocumentProcessor
	{
		/// <summary>
		/// Specify the file path where the resultant doc should be exported.
		/// </summary>
		/// <param name="filePath">Exact file path otherwise will export it in
		/// temp working dir</param>
		IQWDocumentProcessor ExportTo(string filePath);

		/// <summary>
		/// Map the column name from data with the place holder in your docx file.
		/// Note that Data Table name must have a valid Doc Field Name as a table name.
		/// </summary>
		IQWDocumentProcessor BindToData(QWApplicationData data);
	}
}
