// Stands in for QW6Check.exe of the old QW6 suite: "QW6Check <application file>" reads the file and
// writes what it checked to QW6CHECK.LOG in the file's folder.
using System;
using System.IO;

static class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 1) return 1;
        var file = Path.GetFullPath(args[0]);
        string result;
        try { result = File.ReadAllBytes(file).Length + " bytes read"; }
        catch (Exception ex) { result = ex.Message; }
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(file), "QW6CHECK.LOG"),
            $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} CHECK {file}: {result}{Environment.NewLine}");
        return 0;
    }
}
