namespace PELTENOR.UI.WinForms.Components;

/// <summary>
/// The type of a field that 003's BeginView declares and never uses; no member of it is called.
/// </summary>
public class ListViewToolTipHelper
{
}
