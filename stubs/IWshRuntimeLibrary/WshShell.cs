// Stands in for the Windows Script Host object model (IWshRuntimeLibrary: WshShell.CreateShortcut and
// IWshShortcut). Save writes the shortcut as a freedesktop .desktop entry (plain text) at the path asked.
using System.IO;

namespace IWshRuntimeLibrary
{
    public interface IWshShortcut
    {
        string FullName { get; }
        string TargetPath { get; set; }
        string Arguments { get; set; }
        string Description { get; set; }
        string WorkingDirectory { get; set; }
        int WindowStyle { get; set; }
        void Save();
    }

    public class WshShell
    {
        public IWshShortcut CreateShortcut(string pathLink) => new Shortcut { FullName = pathLink };

        private class Shortcut : IWshShortcut
        {
            public string FullName { get; set; }
            public string TargetPath { get; set; } = "";
            public string Arguments { get; set; } = "";
            public string Description { get; set; } = "";
            public string WorkingDirectory { get; set; } = "";
            public int WindowStyle { get; set; } = 1;

            public void Save() => File.WriteAllLines(FullName, new[]
            {
                "[Desktop Entry]", "Type=Application",
                "Name=" + Path.GetFileNameWithoutExtension(FullName),
                "Comment=" + Description,
                "Exec=\"" + TargetPath + "\" " + Arguments,
                "Path=" + WorkingDirectory,
            });
        }
    }
}
