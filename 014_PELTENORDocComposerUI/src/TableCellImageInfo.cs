/*
 * Pairs an image path string with an integer width percentage, both freely settable.
 */
namespace PELTENOR.DocComposer.UI
{
    public class TableCellImageInfo
    {
        public string ImagePath { get; set; }
        public int WidthPercentage { get; set; }
    }
}
