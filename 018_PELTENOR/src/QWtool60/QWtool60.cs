/*
 * Declares two enums tied by TypeIdentifier to COM enums in one scope: OpenModes takes the values
 * 0 to 2, and SortOrders has SortAscending 0 and SortDescending 1.
 */
namespace QWtool60
{
  using System.Runtime.CompilerServices;
  using System.Runtime.InteropServices;
  
  [Guid("7296F9C0-549C-4C8A-A6FF-60A596EFBC87"), TypeIdentifier("2f99106d-f924-4798-9789-85244be9b970", "QWtool60.OpenModes")]
  public enum OpenModes
  {
    FileReadOnly,
    FileCreate,
    FileUpdate,
  }
  
  [Guid("A42AF768-F327-476D-AA88-FEB2581520FA"), TypeIdentifier("2f99106d-f924-4798-9789-85244be9b970", "QWtool60.SortOrders")]
  public enum SortOrders
  {
    SortAscending,
    SortDescending,
  }
}
