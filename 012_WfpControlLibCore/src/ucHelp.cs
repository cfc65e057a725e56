using DevExpress.XtraEditors;
#nullable disable

namespace WfpControlLibCore;

/// <summary>
/// A caption with a value box whose help texts follow Language (set by the localisation when a
/// form's strings are loaded).
/// </summary>
public class ucHelp : ucBase
{
  public ucHelp()
    : base(new TextEdit())
  {
  }

  public string Language { get; set; } = "";

  public string Value
  {
    get => ((TextEdit)Editor).Text;
    set => SetValue(value);
  }
}
