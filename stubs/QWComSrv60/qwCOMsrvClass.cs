// Stands in for the QWComSrv60 COM library (qwCOMsrvClass, device and file input/output). A plain file
// path is read or written as text. The devices (XLS, DDE, OPC, HUB, TCP, FIX, DNA, DIO, CON, written
// "NAME:...") can't be reached here: Success is false and, unless Silent, a message says so.
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace QWComSrv60
{
    public class qwCOMsrvClass
    {
        private static readonly string[] Devices = { "XLS", "DDE", "OPC", "HUB", "TCP", "FIX", "DNA", "DIO", "CON" };

        public bool Silent { get; set; }
        public bool Success { get; private set; }

        private bool IsDevice(string uri)
        {
            var colon = uri?.IndexOf(':') ?? -1;
            if (colon <= 0 || !Devices.Contains(uri.Substring(0, colon), StringComparer.OrdinalIgnoreCase))
                return false;
            Success = false;
            if (!Silent)
                MessageBox.Show("The device '" + uri + "' can't be reached on this machine.", "QWComSrv60", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return true;
        }

        public string ReadInputFile(string uri)
        {
            if (IsDevice(uri))
                return "";
            Success = File.Exists(uri);
            return Success ? File.ReadAllText(uri) : "";
        }

        public void WriteOutputFile(string uri, ref string content)
        {
            if (IsDevice(uri))
                return;
            File.WriteAllText(uri, content);
            Success = true;
        }
    }
}
