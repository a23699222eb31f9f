// Stands in for Syncfusion namespaces that our files import but take nothing from (Syncfusion.Shared,
// Syncfusion.Tools.Windows, Syncfusion.WinForms.Core): a namespace only exists in an assembly through a type in it.
namespace Syncfusion.Shared { internal static class NamespaceMarker { } }
namespace Syncfusion.Tools.Windows { internal static class NamespaceMarker { } }
namespace Syncfusion.WinForms.Core { internal static class NamespaceMarker { } }
