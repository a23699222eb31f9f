using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.UI.WinForms.Features.AuditLogs;
using PELTENOR.UI.WinForms.Features.Applications.Dialogs;
using PELTENOR.UI.WinForms.Features.DataEntry;
using Xunit;

public class Scratch
{
    static void Shot(Form f, string name)
    {
        f.Show(); for (int i = 0; i < 30; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
        Process.Start("import", $"-window root /tmp/s004/{name}.png").WaitForExit();
        Console.WriteLine($"{name}: {f.Bounds} client={f.ClientSize}");
        foreach (Control c in f.Controls) Dump(c, "  ");
        f.Close();
    }
    static void Dump(Control c, string ind) { if (!c.Visible) return; Console.WriteLine($"{ind}{c.Name} {c.GetType().Name} {c.Bounds} '{c.Text}'"); foreach (Control k in c.Controls) Dump(k, ind + "  "); }

    [Fact]
    public void Open()
    {
        var dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "s004" + Guid.NewGuid().ToString("N"))).FullName;
        var iqw = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6", "QW6SHARED.IQW");
        Directory.CreateDirectory(Path.GetDirectoryName(iqw));
        File.WriteAllText(iqw, $"[SYSTEM]\nSHAREDPATH={dir}\nRULESFILE={Path.Combine(dir, "QWRULES.IQW")}\n");
        File.WriteAllLines(Path.Combine(dir, "QWRULES.IQW"), new[] { "[RULE]", "CODE=HIGH", "MIN=1", "MAX=1", "COND=>", "ZONE=UCL" });
        var qwt = Path.Combine(dir, "LINE.QWT");
        File.WriteAllLines(qwt, new[] { "[GENERAL]", "TITLE=Line 1", "[FILE]", "RECORDLEN=40",
            "[FIELD]", "NAME=Date", "TYPE=D", "FORMAT=yyyy-MM-dd", "LENGTH=10", "[FIELD]", "NAME=Time", "TYPE=D", "FORMAT=HH:mm:ss", "LENGTH=8",
            "[FIELD]", "NAME=Temp", "TYPE=N", "DECIMALS=1", "MIN=0", "MAX=50", "UCL=F30", "USL=F40", "TGT=F20", "LCL=F10", "LENGTH=5",
            "[FIELD]", "NAME=Note", "TYPE=T", "LENGTH=20" });
        File.WriteAllLines(Path.ChangeExtension(qwt, ".QWD"), new[] { "2024-01-01 08:00:00\t2024-01-01\t08:00:00\t20.0\tok", "2024-01-01 09:00:00\t2024-01-01\t09:00:00\t31.0\t" });
        Shot(new AddApplicationDialog(), "add");
        var ib = new InputBox(); ib.SetPrompt("Name:"); Shot(ib, "input");
        Shot(new AuditLogsViewer(null, AuditLogTypeFilter.Security), "audit");
        using var repo = new QWRepositoryWrapper();
        repo.Initialize(qwt); repo.Refresh(); repo.GetRecordAtPosition(2);
        foreach (var v in new[] { 1, 3, 4 })
        { var d = new SingleVariableDataEntryDialog(new SingleVariableDataEntryDialogConfig { RepositoryWrapper = repo, VariableIndex = v }); Shot(d, "svd" + v); Console.WriteLine("ERR " + d.Result.ErrorMessage); }
    }
}
