/*
 * Sizing options: equal or automatic segments, fill or percentage columns.
 */
namespace PELTENOR.DocComposer.UI.Controls;
public enum SegmentSizing
{
    Equal,
    Auto
}
public enum ColumnSizeMode
{
    Fill,
    Percentage
}
