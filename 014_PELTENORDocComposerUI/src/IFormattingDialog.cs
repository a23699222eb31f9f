/*
 * A disposable modal dialog that yields the DocumentFieldFormat the user chose.
 */
using Syncfusion.WinForms.Core;
using System;
using System.Windows.Forms;


namespace PELTENOR.DocComposer.UI;


public interface IFormattingDialog : IDisposable
{
    DialogResult ShowDialog(IWin32Window? owner);

    DocumentFieldFormat FieldFormat { get; }
}
