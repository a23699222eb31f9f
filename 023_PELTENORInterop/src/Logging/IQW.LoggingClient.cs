/*
 * Declares the late-bound COM logging contract: one initialization call plus five severity levels,
 * each with overloads that take a message and zero to three string parameters. Every overload
 * carries its own dispatch ID, numbered in level order, because an IDispatch caller selects
 * members by ID and not by .NET overload resolution.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Logging
{
    [ComVisible(true)]
    [Guid("3E4E3B3B-5E2F-4F6E-9B36-2B8E4E2B4F9A")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IQWLoggingClient
    {
        /// <summary>
        /// Must be called before any logging call; the implementing class drops messages until it
        /// has a logger.
        /// </summary>
        [DispId(1)]
        [ComVisible(true)]
        void InitializeLogger(string loggerName);

        /// <summary>
        /// IDs 2 to 5 cover LogDebug with zero to three parameters. Every other level follows the
        /// same block of four consecutive IDs.
        /// </summary>
        [DispId(2)]
        [ComVisible(true)]
        void LogDebug(string message);

        /// <summary>
        /// Parameters are typed as strings only, so a late-bound caller converts numbers or dates
        /// to text before the call.
        /// </summary>
        [DispId(3)]
        [ComVisible(true)]
        void LogDebug(string message, string param1);

        [DispId(4)]
        [ComVisible(true)]
        void LogDebug(string message, string param1, string param2);

        [DispId(5)]
        [ComVisible(true)]
        void LogDebug(string message, string param1, string param2, string param3);

        [DispId(6)]
        [ComVisible(true)]
        void LogInfo(string message);

        [DispId(7)]
        [ComVisible(true)]
        void LogInfo(string message, string param1);

        [DispId(8)]
        [ComVisible(true)]
        void LogInfo(string message, string param1, string param2);

        [DispId(9)]
        [ComVisible(true)]
        void LogInfo(string message, string param1, string param2, string param3);

        [DispId(10)]
        [ComVisible(true)]
        void LogWarning(string message);

        [DispId(11)]
        [ComVisible(true)]
        void LogWarning(string message, string param1);

        [DispId(12)]
        [ComVisible(true)]
        void LogWarning(string message, string param1, string param2);

        [DispId(13)]
        [ComVisible(true)]
        void LogWarning(string message, string param1, string param2, string param3);

        [DispId(14)]
        [ComVisible(true)]
        void LogError(string message);

        [DispId(15)]
        [ComVisible(true)]
        void LogError(string message, string param1);

        [DispId(16)]
        [ComVisible(true)]
        void LogError(string message, string param1, string param2);

        [DispId(17)]
        [ComVisible(true)]
        void LogError(string message, string param1, string param2, string param3);

        /// <summary>
        /// IDs 18 to 21 close the sequence. A new member needs an unused ID rather than shifting
        /// these, or existing callers would reach the wrong method.
        /// </summary>
        [DispId(18)]
        [ComVisible(true)]
        void LogFatal(string message);

        [DispId(19)]
        [ComVisible(true)]
        void LogFatal(string message, string param1);

        [DispId(20)]
        [ComVisible(true)]
        void LogFatal(string message, string param1, string param2);

        [DispId(21)]
        [ComVisible(true)]
        void LogFatal(string message, string param1, string param2, string param3);
    }
}
