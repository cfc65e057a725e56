using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Serializing;
using DevExpress.XtraBars;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.DXErrorProvider;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Localization;
using DevExpress.XtraGrid.Menu;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Layout;
using DevExpress.XtraLayout;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
#nullable disable

namespace WfpControlLibCore;

/// <summary>
/// Callback that receives the form and the grid together, so a handler can work with both without
/// looking either one up.
/// </summary>
public delegate void OnGridHelpShowing(Form form, GridControl grid);

/// <summary>Callback that supplies a tool tip for a value.</summary>
public delegate bool ToolTipDelegate(string valueName, string form);

/// <summary>Callback that supplies a custom string for a value.</summary>
public delegate bool CustStringDelegate(object Ctrl, string valueName, string form);

/// <summary>Position of the caption relative to the editor.</summary>
public enum WfpCaptionPosition
{
  /// <summary>
  /// Zero is the default value of the enum, so a WfpCaptionPosition field or property that is never
  /// assigned means Left.
  /// </summary>
  Left = 0,
  /// <summary>
  /// The values are written out explicitly, so each member keeps its integer even if members are
  /// reordered. Anything that stores or casts these values as integers depends on that.
  /// </summary>
  Top = 1,
  /// <summary>
  /// Existing numbers must stay fixed. A new position should take the next unused number, not a
  /// renumbered slot.
  /// </summary>
  NoCaption = 2,
  InlineCaption = 3,
}

/// <summary>Size of the editor.</summary>
public enum WfpEditorSize
{
  /// <summary>
  /// Zero is the default value of the enum, so a WfpEditorSize that is never assigned means Normal.
  /// </summary>
  Normal = 0,
  /// <summary>
  /// The numbers are explicit for the same reason as in WfpCaptionPosition. Changing them would
  /// alter the integer behind any value already stored or cast.
  /// </summary>
  Long = 1,
  /// <summary>
  /// Custom is the only member not named for a fixed size. The interface pairs this enum with
  /// ValueCustomWidth.
  /// </summary>
  Custom = 2,
}

/// <summary>
///  This is the Base class interface for the dynamic WFP edit control library.
/// </summary>
public interface IWfpControls
{
  /// <summary>Value changed event handler</summary>
  public delegate void ValueChangedEventHandler();

  /// <summary>ValueEdit changed event handler.</summary>
  public delegate void ValueEditChangedEventHandler();

  /// <summary>Control KeyPress event handler.</summary>
  public delegate void ValueKeyPressEventHandler(ref KeyPressEventArgs e);

  /// <summary> Press Ctrl event handler. </summary>
  public delegate void ValuePressCtrlEventHandler();

  /// <summary>Press Enter event handler.</summary>
  public delegate void ValuePressEnterEventHandler();

  /// <summary>Press TAB event handler.</summary>
  public delegate void ValuePressTabEventHandler(bool forward);

  /// <summary>Editor object property.</summary>
  object ValueEdit { get; set; }

  /// <summary>The editor lock state.</summary>
  bool ValueLock { get; set; }

  /// <summary>Whether a value is required.</summary>
  bool ValueRequired { get; set; }

  /// <summary>The editor Enable property.</summary>
  bool ValueEnabled { get; set; }

  /// <summary>The value caption text.</summary>
  string ValueCaption { get; set; }

  /// <summary>editor total control width.</summary>
  int ValueCustomWidth { get; set; }

  /// <summary>The value caption tool tip.</summary>
  string ValueCaptionToolTip { get; set; }

  /// <summary>The value editor size.</summary>
  WfpEditorSize ValueEditorSize { get; set; }

  /// <summary>The value caption position.</summary>
  WfpCaptionPosition ValueCaptionPosition { get; set; }

  /// <summary>The editor SuperTooltip property.</summary>
  SuperToolTip ValueSuperTip { set; }

  /// <summary> ValueEdit changed event. </summary>
  event IWfpControls.ValueEditChangedEventHandler ValueEditChanged;

  /// <summary>Editor object changed event.</summary>
  event IWfpControls.ValueChangedEventHandler ValueChanged;

  /// <summary>Ctrl key pressed event.</summary>
  event IWfpControls.ValuePressCtrlEventHandler ValuePressCtrl;

  /// <summary>Enter key pressed event.</summary>
  event IWfpControls.ValuePressEnterEventHandler ValuePressEnter;

  /// <summary>TAB key pressed event.</summary>
  event IWfpControls.ValuePressTabEventHandler ValuePressTab;

  /// <summary>Control keypress event.</summary>
  event IWfpControls.ValueKeyPressEventHandler ValueKeyPress;

  /// <summary>Set ToolTip call back function.</summary>
  /// <param name="toolTip">Callback delegate function.</param>
  void SetToolTipDelegate(ToolTipDelegate toolTip);

  /// <summary>Set callback function to get string value.</summary>
  /// <param name="custString">Callback function.</param>
  void SetCustStringDelegate(CustStringDelegate custString);

  /// <summary>Internal editor object.</summary>
  BaseControl Editor { get; }

  /// <summary>The internal label object.</summary>
  LabelControl Label { get; }

  /// <summary>The editor's localisation parent control name.</summary>
  string ValueLocParentControlName { get; set; }

  /// <summary>The editor's localisation caption string id.</summary>
  int ValueLocCaptionStringId { get; set; }
}
