/*
 * Kinds of element a document holds: text, image or table.
 */
namespace PELTENOR.DocComposer.UI;
public enum DocumentElementTypes
{
    Text,
    Image,
    Table
}
