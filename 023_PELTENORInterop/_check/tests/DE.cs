using System.Windows.Forms;
using Xunit;
namespace PELTENOR.Interop.Tests {
public class DE : IClassFixture<SharedFolder> {
  readonly SharedFolder _s; public DE(SharedFolder s) { _s = s; }
  [Fact] public void DataEntry() {
    var dir = Directory.CreateDirectory(Path.Combine(_s.Dir, "de")).FullName; var app = Path.Combine(dir, "Plant.QWT");
    File.WriteAllText(app, "[GENERAL]\nTITLE=Plant\n[FIELD]\nNAME=Date\nTYPE=D\nRAWFIELD=1\n[FIELD]\nNAME=Time\nTYPE=T\nRAWFIELD=2\n[FIELD]\nNAME=Temp\nTYPE=N\nDECIMALS=1\nRAWFIELD=3\n");
    File.WriteAllText(Path.ChangeExtension(app, ".QWD"), "2024-01-01 10:00:00\t2024-01-01\t10:00:00\t50\n");
    var select = new QWSelect60.QWselect { Filename = app }; var repository = new QwRep60.QWRepository(); select.Initialize();
    ((QWSelect60._QWselect)select).Refresh(ref repository); repository.CurrentRecord = 1;
    EventHandler answer = (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList()) { Console.WriteLine(f.GetType() + " " + f.Text + " accept=" + f.AcceptButton + " cancel=" + f.CancelButton); foreach (Control c in f.Controls) Console.WriteLine("  " + c.GetType().Name + " " + c.Name + " " + c.Visible); f.Close(); } };
    Application.Idle += answer;
    try {
      var r = new PELTENOR.Interop.DataEntry.QWSingleVariableDataEntryDialog().ShowDialog(new PELTENOR.Interop.DataEntry.QWSingleVariableDataEntryDialogConfig { VariableIndex = 3 }, repository, select);
      Console.WriteLine($"cancelled {r.Cancelled} value '{r.VariableValue}' err '{r.ErrorMessage}'");
    } finally { Application.Idle -= answer; }
  }
}}
