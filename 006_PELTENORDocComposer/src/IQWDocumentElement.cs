/*
 * Declares element alignments, element kinds, and the interface exposing a document element's
 * name.
 */
namespace PELTENOR.DocComposer
{
	public enum QWElementAlignments
	{
		Left,
		Right,
		Center
	}

	public enum QWDocumentElementTypes
	{
		Text,
		Image,
		Table
	}

	public interface IQWDocumentElement
	{
		string Name { get; }
	}
}
