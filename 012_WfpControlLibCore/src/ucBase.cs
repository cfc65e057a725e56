using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
#nullable disable

namespace WfpControlLibCore;

/// <summary>
/// Common part of the edit controls: a caption label and one editor, laid out per
/// ValueCaptionPosition, with the IWfpControls values, events and callbacks.
/// </summary>
public abstract class ucBase : XtraUserControl, IWfpControls
{
  /// <summary>Width of the caption column when the caption stands left of the editor.</summary>
  protected const int CaptionWidth = 130;

  private readonly LabelControl _label = new LabelControl();
  private readonly ToolTip _tips = new ToolTip();
  private string _captionToolTip = "";
  private readonly BaseEdit _editor;
  private bool _lock;
  private bool _required;
  private int _customWidth;
  private WfpEditorSize _editorSize = WfpEditorSize.Normal;
  private WfpCaptionPosition _captionPosition = WfpCaptionPosition.Left;
  private ToolTipDelegate _toolTip;
  private CustStringDelegate _custString;
  private int _settingValue;
  private int _captionWidth = CaptionWidth;

  public event IWfpControls.ValueEditChangedEventHandler ValueEditChanged;
  public event IWfpControls.ValueChangedEventHandler ValueChanged;
  public event IWfpControls.ValuePressCtrlEventHandler ValuePressCtrl;
  public event IWfpControls.ValuePressEnterEventHandler ValuePressEnter;
  public event IWfpControls.ValuePressTabEventHandler ValuePressTab;
  public event IWfpControls.ValueKeyPressEventHandler ValueKeyPress;

  protected ucBase(BaseEdit editor)
  {
    _editor = editor;
    _label.AutoSizeMode = LabelAutoSizeMode.None;
    Controls.Add(_editor);
    Controls.Add(_label);
    Size = new Size(360, 20);
    _editor.EditValueChanged += (s, e) =>
    {
      if (_settingValue == 0)
        ValueEditChanged?.Invoke();
      ValueChanged?.Invoke();
    };
    _editor.KeyDown += Editor_KeyDown;
    _editor.KeyPress += (s, e) => ValueKeyPress?.Invoke(ref e);
    LayoutParts();
  }

  private void Editor_KeyDown(object sender, KeyEventArgs e)
  {
    if (e.KeyCode == Keys.Enter)
      ValuePressEnter?.Invoke();
    else if (e.KeyCode == Keys.Tab)
      ValuePressTab?.Invoke(!e.Shift);
    else if (e.KeyCode == Keys.ControlKey)
      ValuePressCtrl?.Invoke();
  }

  /// <summary>Sets the editor's value from code: ValueChanged is raised, ValueEditChanged not.</summary>
  protected void SetValue(object value)
  {
    _settingValue++;
    try
    {
      _editor.EditValue = value;
    }
    finally
    {
      _settingValue--;
    }
  }

  /// <summary>Raised by a derived control when the user chose a value by other means than typing.</summary>
  protected void OnValueEdited()
  {
    ValueEditChanged?.Invoke();
  }

  public object ValueEdit
  {
    get => _editor.EditValue;
    set => SetValue(value);
  }

  /// <summary>A locked editor shows its value but takes no input.</summary>
  public virtual bool ValueLock
  {
    get => _lock;
    set
    {
      _lock = value;
      _editor.ReadOnly = value;
    }
  }

  /// <summary>A required value is marked by a bold caption.</summary>
  public bool ValueRequired
  {
    get => _required;
    set
    {
      _required = value;
      _label.Font = new Font(Font, value ? FontStyle.Bold : FontStyle.Regular);
    }
  }

  public bool ValueEnabled
  {
    get => _editor.Enabled;
    set => _editor.Enabled = value;
  }

  public string ValueCaption
  {
    get => _label.Text;
    set
    {
      _label.Text = value;
      LayoutParts();
    }
  }

  /// <summary>The control's total width when ValueEditorSize is Custom.</summary>
  public int ValueCustomWidth
  {
    get => _customWidth;
    set
    {
      _customWidth = value;
      LayoutParts();
    }
  }

  public string ValueCaptionToolTip
  {
    get => _captionToolTip;
    set
    {
      _captionToolTip = value;
      _tips.SetToolTip(_label, value);
    }
  }

  public WfpEditorSize ValueEditorSize
  {
    get => _editorSize;
    set
    {
      _editorSize = value;
      LayoutParts();
    }
  }

  public WfpCaptionPosition ValueCaptionPosition
  {
    get => _captionPosition;
    set
    {
      _captionPosition = value;
      LayoutParts();
    }
  }

  /// <summary>The tool tip's texts are shown over the editor.</summary>
  public SuperToolTip ValueSuperTip
  {
    set => SetEditorToolTip(value?.ToString());
  }

  private void SetEditorToolTip(string text)
  {
    _tips.SetToolTip(_editor, text);
    foreach (Control c in _editor.Controls)
      _tips.SetToolTip(c, text);
  }

  public BaseControl Editor => _editor;

  public LabelControl Label => _label;

  public string ValueLocParentControlName { get; set; }

  public int ValueLocCaptionStringId { get; set; }

  public void SetToolTipDelegate(ToolTipDelegate toolTip)
  {
    _toolTip = toolTip;
  }

  public void SetCustStringDelegate(CustStringDelegate custString)
  {
    _custString = custString;
  }

  /// <summary>The callbacks are asked once the control stands on its form.</summary>
  protected override void OnLoad(EventArgs e)
  {
    base.OnLoad(e);
    string form = FindForm()?.Name;
    _toolTip?.Invoke(Name, form);
    _custString?.Invoke(this, Name, form);
  }

  protected override void Dispose(bool disposing)
  {
    if (disposing)
      _tips.Dispose();
    base.Dispose(disposing);
  }

  protected override void OnResize(EventArgs e)
  {
    base.OnResize(e);
    LayoutParts();
  }

  /// <summary>The form's auto-scaling widens the caption column as it widens the control.</summary>
  protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
  {
    if ((specified & BoundsSpecified.Width) != 0)
      _captionWidth = (int)Math.Round(_captionWidth * factor.Width);
    base.ScaleControl(factor, specified);
  }

  /// <summary>Lays the parts out again after the form's auto-scaling has scaled them a second time.</summary>
  protected override void OnLayout(LayoutEventArgs e)
  {
    base.OnLayout(e);
    LayoutParts();
  }

  /// <summary>Places caption and editor: caption left (a fixed column), on top, or not shown.</summary>
  private void LayoutParts()
  {
    if (_label == null || _editor == null)
      return;
    if (_editorSize == WfpEditorSize.Custom && _customWidth > 0 && Width != _customWidth)
    {
      Width = _customWidth;
      return;
    }
    bool showCaption = _captionPosition == WfpCaptionPosition.Left || _captionPosition == WfpCaptionPosition.Top;
    _label.Visible = showCaption;
    if (_captionPosition == WfpCaptionPosition.InlineCaption)
      SetEditorToolTip(_label.Text);
    if (!showCaption)
    {
      _editor.SetBounds(0, 0, Width, Height);
    }
    else if (_captionPosition == WfpCaptionPosition.Top)
    {
      int h = Math.Min(Height / 2, _label.Font.Height + 2);
      _label.SetBounds(0, 0, Width, h);
      _editor.SetBounds(0, h, Width, Height - h);
    }
    else
    {
      int w = Math.Min(_captionWidth, Width / 2);
      _label.SetBounds(0, 3, w, Height - 3);
      _editor.SetBounds(w, 0, Width - w, Height);
    }
  }
}
