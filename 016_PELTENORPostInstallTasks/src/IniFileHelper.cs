/*
 * Wraps the Win32 private-profile functions to read and write section/key values in one INI file
 * whose path is fixed at construction. Reads return empty when the file is absent. Writes go
 * straight to the API. Backup copies the file into a folder named after the current run's id.
 */
using PELTENOR.Shared;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace PELTENOR.PostInstallTasks
{
    public class IniFileHelper
    {
        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        private static extern int GetPrivateProfileString(string Section, string Key, string Default, StringBuilder RetVal, int Size, string FilePath);

        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        private static extern long WritePrivateProfileString(string Section, string Key, string Value, string FilePath);

        public string FilePath { get; private set; }

        public IniFileHelper(string filePath) => FilePath = filePath;

        public bool Exists() => File.Exists(FilePath);

        public string ReadValue(string section, string key)
        {
            if (!Exists())
                return string.Empty;

            // The fixed 255-character buffer limits how much of a value is returned. The empty
            // default makes a missing key read as "".
            StringBuilder retVal = new StringBuilder(255);
            GetPrivateProfileString(section, key, "", retVal, 255, FilePath);
            return retVal.ToString();
        }

        public void WriteValue(string section, string key, string value) => WritePrivateProfileString(section, key, value, FilePath);

        /// <summary>
        /// A key that holds an empty value counts as absent.
        /// </summary>
        public bool KeyExists(string section, string key) => Exists() && ReadValue(section, key).Length > 0;

        public void Backup()
        {
            if (Exists())
            {
                //We need to use the same file name as the original file, to prevent conflicts among backup copies
                string backupPath = Path.Combine(PathUtils.GetDirectoryNameSafe(FilePath) ?? Path.GetPathRoot(FilePath), "Backup", Program.RunGuid.ToString(), Path.GetFileName(FilePath));
                Directory.CreateDirectory(PathUtils.GetDirectoryNameSafe(backupPath));
                // Overwrite is on, so a second backup within the same run replaces the first copy.
                File.Copy(FilePath, backupPath, true);
            }
        }
    }
}
