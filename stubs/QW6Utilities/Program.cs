// Stands in for QW6Utilities.exe of the old QW6 suite: "QW6Utilities MOVE <job file>" reads the job
// (QWMOVE.MOV, written by QWBatchMove) and writes what it was asked to do to QWMOVE.LOG beside it.
using System;
using System.IO;
using System.Linq;

static class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 2 || !args[0].Equals("MOVE", StringComparison.OrdinalIgnoreCase)) return 1;
        var job = File.ReadAllLines(args[1]).Where(l => l.Contains("=")).Select(l => l.Trim());
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(args[1])), "QWMOVE.LOG"),
            $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} MOVE {string.Join("; ", job)}{Environment.NewLine}");
        return 0;
    }
}
