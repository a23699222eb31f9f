/*
 * Declares a dual COM logging interface. After InitializeLogger names a logger, callers write
 * messages at five levels, each with zero to three extra string arguments. COM has no overloading,
 * so each overload is a separate interface member with its own vtable slot. All text crosses as
 * BSTR. None of the members carries a DispId, so their position in the declaration is what fixes
 * the interface layout.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Logging;

[ComVisible(true)]
[Guid("7F68CE2B-8044-4531-A5B7-FB2EE20F9BD9")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWLoggingClient
{
    /// <summary>
    /// Takes only the logger name and returns nothing, so a caller gets no sign of whether
    /// initialization succeeded.
    /// </summary>
    void InitializeLogger([In][MarshalAs(UnmanagedType.BStr)] string loggerName);

    /// <summary>
    /// The levels are declared in alphabetical order, not by severity. Reordering them or inserting
    /// an overload shifts the vtable slots that early-bound callers already use.
    /// </summary>
    void LogDebug([In][MarshalAs(UnmanagedType.BStr)] string message);
    void LogDebug([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1);
    void LogDebug([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2);
    void LogDebug([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2, [In][MarshalAs(UnmanagedType.BStr)] string param3);

    /// <summary>
    /// The error level repeats the debug shape exactly: message first, then param1 to param3 in
    /// order.
    /// </summary>
    void LogError([In][MarshalAs(UnmanagedType.BStr)] string message);
    void LogError([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1);
    void LogError([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2);
    void LogError([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2, [In][MarshalAs(UnmanagedType.BStr)] string param3);

    /// <summary>
    /// The fatal level repeats that shape, so a call with four strings always resolves to the last
    /// overload here.
    /// </summary>
    void LogFatal([In][MarshalAs(UnmanagedType.BStr)] string message);
    void LogFatal([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1);
    void LogFatal([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2);
    void LogFatal([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2, [In][MarshalAs(UnmanagedType.BStr)] string param3);

    /// <summary>
    /// The info level follows the same pattern, with one overload for each count of extra arguments
    /// from zero to three.
    /// </summary>
    void LogInfo([In][MarshalAs(UnmanagedType.BStr)] string message);
    void LogInfo([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1);
    void LogInfo([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2);
    void LogInfo([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2, [In][MarshalAs(UnmanagedType.BStr)] string param3);

    /// <summary>
    /// The warning level ends the interface, so its last overload holds the final slot.
    /// </summary>
    void LogWarning([In][MarshalAs(UnmanagedType.BStr)] string message);
    void LogWarning([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1);
    void LogWarning([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2);
    void LogWarning([In][MarshalAs(UnmanagedType.BStr)] string message, [In][MarshalAs(UnmanagedType.BStr)] string param1, [In][MarshalAs(UnmanagedType.BStr)] string param2, [In][MarshalAs(UnmanagedType.BStr)] string param3);
}
