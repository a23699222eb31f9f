// Stands in for the QWlicense60 COM library (License, the client of the licence server). There is no
// licence server here and none is looked for: Connect always fails with a refusal, ShowRegister returns
// 0 (not registered), the queries find no server, and no key, file, date or setting changes that.
// The demo days are not granted either.
using System;

namespace QWlicense60
{
    public interface _License
    {
        int ShowRegister(int hwnd);
        void ShowQueryDialog(int hwnd);
    }

    public class License : _License, IDisposable
    {
        private const int RefusedError = 1;

        public string ProductName { get; set; }
        public string ProductID { get; set; }
        public int DemoDays { get; set; }
        public int Interval { get; set; }
        public int Timeout { get; set; }
        public string ClientName { get; set; }
        public string ClientData { get; set; }

        public bool Connected => false;
        public int LastError { get; private set; }
        public string LastErrorMessage { get; private set; } = "";
        // No server was found, and nobody is registered.
        public string ServerIP => "";
        public string ServerPort => "";
        public string RegName1 => "";
        public string RegName2 => "";
        public string LicenseNo => "";

        /// <summary>The licence file is not read: no file can grant a licence.</summary>
        public void CheckForLicenseFile(string fileName) { }

        public void Connect()
        {
            LastError = RefusedError;
            LastErrorMessage = "The licence of " + ProductName + " was refused: no licence server is available on this machine.";
        }

        public void Disconnect() { }
        public void CheckIn() { }
        public void Dispose() { }

        public object QueryServer(string productId) => "";
        public string QueryConfig(string productId) => "";

        /// <summary>Registration is not possible here: 0, not registered.</summary>
        public int ShowRegister(int hwnd) => 0;

        public void ShowQueryDialog(int hwnd) => throw new InvalidOperationException("No licence server was found.");
    }
}
