using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
#nullable disable

namespace WfpControlLibCore;

/// <summary>
/// A caption with a path box and a "..." button. The button opens a folder dialog, or a file dialog
/// when ValueFileDialogFilter is set (e.g. "PDF|*.pdf"); the chosen path becomes Value.
/// </summary>
public class ucPathChooser : ucBase
{
  public ucPathChooser()
    : base(new ButtonEdit())
  {
    ((ButtonEdit)Editor).ButtonClick += PathButton_Click;
  }

  public string ValueFileDialogFilter { get; set; } = "";

  /// <summary>The path; "" when none is set.</summary>
  public string Value
  {
    get => ((ButtonEdit)Editor).Text ?? "";
    set => SetValue(value);
  }

  private void PathButton_Click(object sender, ButtonPressedEventArgs e)
  {
    if (ValueLock || !ValueEnabled)
      return;
    string path = ChoosePath();
    if (path != null)
    {
      Value = path;
      OnValueEdited();
    }
  }

  /// <summary>Shows the dialog; returns the chosen path, or Nothing when it was cancelled.</summary>
  private string ChoosePath()
  {
    if (string.IsNullOrEmpty(ValueFileDialogFilter))
    {
      using (var dlg = new FolderBrowserDialog { SelectedPath = Value, Description = ValueCaption })
        return dlg.ShowDialog(FindForm()) == DialogResult.OK ? dlg.SelectedPath : null;
    }
    using (var dlg = new OpenFileDialog { Filter = ValueFileDialogFilter, FileName = Value, Title = ValueCaption, CheckFileExists = false })
      return dlg.ShowDialog(FindForm()) == DialogResult.OK ? dlg.FileName : null;
  }
}
