using DevExpress.XtraEditors;
#nullable disable

namespace WfpControlLibCore;

/// <summary>A caption with a text box; Value is the text.</summary>
public class ucText : ucBase
{
  public ucText()
    : base(new TextEdit())
  {
  }

  public string Value
  {
    get => ((TextEdit)Editor).Text;
    set => SetValue(value);
  }
}
