' Stand-in for DevExpress (not served by any registry): DevExpress.XtraRichEdit, a rich text editor on the
' framework's RichTextBox (RTF in and out, find and replace), and the bar items that work on it.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports DevExpress.XtraRichEdit.API.Native

Namespace DevExpress.XtraRichEdit

    Public Enum DocumentFormat
        Undefined = 0
        PlainText = 1
        Rtf = 2
        Html = 3
        OpenXml = 4
    End Enum

    Public Class DocumentSaveOptions
        Public Property CurrentFormat As DocumentFormat = DocumentFormat.Rtf
        Public Property CurrentFileName As String = ""
    End Class

    Public Class RichEditControlOptions
        Public ReadOnly Property DocumentSaveOptions As New DocumentSaveOptions
    End Class

    ''' <summary>A rich text editor. RtfText is the document as RTF, Text as plain text.</summary>
    Public Class RichEditControl
        Inherits XtraEditors.BaseControl

        Friend ReadOnly Box As New RichTextBox With {.Dock = DockStyle.Fill, .HideSelection = False}

        Public ReadOnly Property Options As New RichEditControlOptions
        Public ReadOnly Property Document As Document
        Public Property MenuManager As Global.DevExpress.Utils.Menu.IDXMenuManager

        Public Sub New()
            Document = New Document(Me)
            Controls.Add(Box)
            AddHandler Box.TextChanged, Sub(s, e) OnTextChanged(e)
        End Sub

        Public Property RtfText As String
            Get
                Return Box.Rtf
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    Box.Clear()
                ElseIf value.TrimStart().StartsWith("{\rtf", StringComparison.Ordinal) Then
                    Box.Rtf = value
                Else
                    Box.Text = value
                End If
            End Set
        End Property

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return Box.Text
            End Get
            Set(value As String)
                Box.Text = If(value, "")
            End Set
        End Property

        Public Sub Undo()
            Box.Undo()
        End Sub

        Public Sub Redo()
            Box.Redo()
        End Sub

        Public Sub CreateNewDocument()
            Box.Clear()
            Options.DocumentSaveOptions.CurrentFileName = ""
        End Sub

        Public Sub LoadDocument(fileName As String)
            ' Only a .rtf extension loads as RTF here, and every other file, .docx or .html
            ' included, is read as plain text; DevExpress picks the format from the extension and
            ' reads those formats too.
            Document.LoadDocument(fileName, If(IO.Path.GetExtension(fileName).ToLowerInvariant() = ".rtf", DocumentFormat.Rtf, DocumentFormat.PlainText))
            Options.DocumentSaveOptions.CurrentFileName = fileName
        End Sub

        Public Sub SaveDocument(fileName As String, format As DocumentFormat)
            ' Any format other than Rtf, Html and OpenXml included, is written as plain text in
            ' this stub, while DevExpress writes the chosen format.
            IO.File.WriteAllText(fileName, If(format = DocumentFormat.Rtf, Box.Rtf, Box.Text))
            Options.DocumentSaveOptions.CurrentFileName = fileName
        End Sub

        ''' <summary>Asks for a file and loads it.</summary>
        Public Sub LoadDocument()
            Using d As New OpenFileDialog With {.Filter = "Rich Text (*.rtf)|*.rtf|Text (*.txt)|*.txt|*.*|*.*"}
                If d.ShowDialog(FindForm()) = DialogResult.OK Then LoadDocument(d.FileName)
            End Using
        End Sub

        ''' <summary>Saves to the current file, or asks for one.</summary>
        Public Sub SaveDocument()
            If Options.DocumentSaveOptions.CurrentFileName = "" Then
                SaveDocumentAs()
            Else
                SaveDocument(Options.DocumentSaveOptions.CurrentFileName, FormatOf(Options.DocumentSaveOptions.CurrentFileName))
            End If
        End Sub

        Public Sub SaveDocumentAs()
            Using d As New SaveFileDialog With {.Filter = "Rich Text (*.rtf)|*.rtf|Text (*.txt)|*.txt"}
                If d.ShowDialog(FindForm()) = DialogResult.OK Then SaveDocument(d.FileName, FormatOf(d.FileName))
            End Using
        End Sub

        Private Shared Function FormatOf(fileName As String) As DocumentFormat
            Return If(IO.Path.GetExtension(fileName).ToLowerInvariant() = ".txt", DocumentFormat.PlainText, DocumentFormat.Rtf)
        End Function

        ''' <summary>A print document drawing the plain text page by page.</summary>
        Friend Function CreatePrintDocument() As PrintDocument
            ' Every print path here draws only the plain text in the editor's single font, so the
            ' formatting is lost, and the preview is the framework's PrintPreviewDialog;
            ' DevExpress prints and previews the formatted document.
            Dim pd As New PrintDocument
            Dim rest As String = Nothing
            AddHandler pd.BeginPrint, Sub() rest = Box.Text
            AddHandler pd.PrintPage, Sub(s, e)
                                         Dim chars, lines As Integer
                                         e.Graphics.MeasureString(rest, Box.Font, e.MarginBounds.Size, StringFormat.GenericTypographic, chars, lines)
                                         e.Graphics.DrawString(rest.Substring(0, chars), Box.Font, Brushes.Black, e.MarginBounds, StringFormat.GenericTypographic)
                                         rest = rest.Substring(chars)
                                         e.HasMorePages = rest.Length > 0
                                     End Sub
            Return pd
        End Function

        Public Sub Print()
            CreatePrintDocument().Print()
        End Sub

        Public Sub ShowPrintDialog()
            Using d As New PrintDialog With {.Document = CreatePrintDocument(), .UseEXDialog = True}
                If d.ShowDialog(FindForm()) = DialogResult.OK Then d.Document.Print()
            End Using
        End Sub

        Public Sub ShowPrintPreview()
            Using d As New PrintPreviewDialog With {.Document = CreatePrintDocument()}
                d.ShowDialog(FindForm())
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraRichEdit.API.Native

    <Flags>
    Public Enum SearchOptions
        None = 0
        CaseSensitive = 1
        WholeWord = 2
    End Enum

    Public Class DocumentPosition
        Public ReadOnly Property ToInt As Integer
        Friend Sub New(pos As Integer)
            ToInt = pos
        End Sub
        Public Overrides Function ToString() As String
            Return ToInt.ToString()
        End Function
    End Class

    ''' <summary>A stretch of the document text (start and length in characters).</summary>
    Public Class DocumentRange
        Public ReadOnly Property Start As DocumentPosition
        Public ReadOnly Property [End] As DocumentPosition
        Public ReadOnly Property Length As Integer
        Friend Sub New(start As Integer, length As Integer)
            Me.Start = New DocumentPosition(start)
            Me.End = New DocumentPosition(start + length)
            Me.Length = length
        End Sub
    End Class

    ''' <summary>The document of a RichEditControl: load, find, replace and export.</summary>
    Public Class Document
        Private ReadOnly _owner As RichEditControl

        Friend Sub New(owner As RichEditControl)
            _owner = owner
        End Sub

        Private ReadOnly Property Box As RichTextBox
            Get
                Return _owner.Box
            End Get
        End Property

        ''' <summary>The whole document.</summary>
        Public ReadOnly Property Range As DocumentRange
            Get
                Return New DocumentRange(0, Box.TextLength)
            End Get
        End Property

        Public Function LoadDocument(stream As IO.Stream, format As DocumentFormat) As Boolean
            Using r As New IO.StreamReader(stream, System.Text.Encoding.Default, True)
                Dim content = r.ReadToEnd()
                If format = DocumentFormat.Rtf Then Box.Rtf = content Else Box.Text = content
            End Using
            Return True
        End Function

        Public Function LoadDocument(fileName As String, format As DocumentFormat) As Boolean
            Using fs = IO.File.OpenRead(fileName)
                Return LoadDocument(fs, format)
            End Using
        End Function

        Private Shared Function Finds(options As SearchOptions) As RichTextBoxFinds
            Dim f = RichTextBoxFinds.None
            If (options And SearchOptions.CaseSensitive) <> 0 Then f = f Or RichTextBoxFinds.MatchCase
            If (options And SearchOptions.WholeWord) <> 0 Then f = f Or RichTextBoxFinds.WholeWord
            Return f
        End Function

        ''' <summary>Every place the text occurs (case-insensitive unless CaseSensitive).</summary>
        Public Function FindAll(text As String, options As SearchOptions) As DocumentRange()
            Dim found As New List(Of DocumentRange)
            If String.IsNullOrEmpty(text) Then Return found.ToArray()
            Dim comparison = If((options And SearchOptions.CaseSensitive) <> 0, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim all = Box.Text
            Dim pos = all.IndexOf(text, 0, comparison)
            While pos >= 0
                If (options And SearchOptions.WholeWord) = 0 OrElse IsWholeWord(all, pos, text.Length) Then found.Add(New DocumentRange(pos, text.Length))
                pos = all.IndexOf(text, pos + text.Length, comparison)
            End While
            Return found.ToArray()
        End Function

        Private Shared Function IsWholeWord(all As String, pos As Integer, len As Integer) As Boolean
            Dim before = pos = 0 OrElse Not Char.IsLetterOrDigit(all(pos - 1))
            Dim after = pos + len >= all.Length OrElse Not Char.IsLetterOrDigit(all(pos + len))
            Return before AndAlso after
        End Function

        ''' <summary>Replaces every occurrence in place (keeping the formatting around it); returns how many.</summary>
        Public Function ReplaceAll(text As String, replaceWith As String, options As SearchOptions) As Integer
            Dim ranges = FindAll(text, options)
            ' From the end, so the earlier positions stay valid.
            For i = ranges.Length - 1 To 0 Step -1
                Box.Select(ranges(i).Start.ToInt, ranges(i).Length)
                Box.SelectedText = If(replaceWith, "")
            Next
            Return ranges.Length
        End Function

        ''' <summary>The RTF of a range (the whole document for Range).</summary>
        Public Function GetRtfText(range As DocumentRange) As String
            If range.Start.ToInt = 0 AndAlso range.Length >= Box.TextLength Then Return Box.Rtf
            Dim selStart = Box.SelectionStart, selLen = Box.SelectionLength
            Box.Select(range.Start.ToInt, range.Length)
            Dim rtf = Box.SelectedRtf
            Box.Select(selStart, selLen)
            Return rtf
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraRichEdit.UI

    ''' <summary>Links rich edit bar items to the editor they work on.</summary>
    Public Class RichEditBarController
        Inherits Component
        Implements ISupportInitialize

        Public ReadOnly Property BarItems As New List(Of RichEditCommandBarItem)
        Public Property Control As RichEditControl

        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each i In BarItems
                i.Controller = Me
            Next
        End Sub
    End Class

    ''' <summary>A bar button that runs an editor command on the controller's RichEditControl when clicked.</summary>
    Public MustInherit Class RichEditCommandBarItem
        Inherits XtraBars.BarButtonItem

        Friend Property Controller As RichEditBarController

        Protected Friend Overrides Sub OnClick(link As XtraBars.BarItemLink)
            If Not Enabled Then Return
            Dim c = Controller?.Control
            If c IsNot Nothing Then Execute(c)
            MyBase.OnClick(link)
        End Sub

        Friend Overridable Sub Execute(control As RichEditControl)
        End Sub
    End Class

    Public Class UndoItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Rückgängig"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.Undo()
        End Sub
    End Class

    Public Class RedoItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Wiederholen"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.Redo()
        End Sub
    End Class

    Public Class FileNewItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Neu"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.CreateNewDocument()
        End Sub
    End Class

    Public Class FileOpenItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Öffnen"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.LoadDocument()
        End Sub
    End Class

    Public Class FileSaveItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Speichern"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.SaveDocument()
        End Sub
    End Class

    Public Class FileSaveAsItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Speichern unter"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.SaveDocumentAs()
        End Sub
    End Class

    Public Class QuickPrintItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Schnelldruck"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.Print()
        End Sub
    End Class

    Public Class PrintItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Drucken"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.ShowPrintDialog()
        End Sub
    End Class

    Public Class PrintPreviewItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Seitenansicht"
        End Sub
        Friend Overrides Sub Execute(control As RichEditControl)
            control.ShowPrintPreview()
        End Sub
    End Class

    ' The items below have no command in the stand-in (no encryption, document properties or mail merge).

    Public Class EncryptDocumentItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Verschlüsseln"
        End Sub
    End Class

    Public Class ShowDocumentPropertiesFormItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Eigenschaften"
        End Sub
    End Class

    Public Class InsertMergeFieldItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Seriendruckfeld einfügen"
        End Sub
    End Class

    Public Class ShowAllFieldCodesItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Feldfunktionen"
        End Sub
    End Class

    Public Class ShowAllFieldResultsItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Feldergebnisse"
        End Sub
    End Class

    Public Class ToggleViewMergedDataItem
        Inherits RichEditCommandBarItem
        Public Sub New()
            Caption = "Seriendruckvorschau"
        End Sub
    End Class

End Namespace
