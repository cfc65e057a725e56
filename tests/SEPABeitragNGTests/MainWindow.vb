Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Threading
Imports SEPA_Beitrag_NG

''' <summary>
''' The program started as its users start it (AppMgr.Main with a connection string, a user and an ACL)
''' on a UI thread of its own, for the tests that work through its main window.
''' </summary>
Friend Class MainWindow
    Implements IDisposable

    Friend ReadOnly Form As FrmMain
    Private ReadOnly ui As Thread
    Private failure As Exception

    Friend Sub New(connStr As String, Optional user As String = "2", Optional acl As String = "1")
        ui = New Thread(Sub()
                            Try
                                FreeLeftMutex()
                                ' Main reads its arguments from My.Application (one per thread).
                                Dim app = GetType(AppMgr).Assembly.GetType("SEPA_Beitrag_NG.My.MyProject").
                                    GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                                app.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).
                                    SetValue(app, New ReadOnlyCollection(Of String)({connStr, user, acl}))
                                AppMgr.Main(Nothing)
                                ' Main keeps its mutex; let go of it here, before the thread ends, so the next start finds it free.
                                Using m As New Mutex(False, MutexName())
                                    m.ReleaseMutex()
                                End Using
                            Catch ex As Exception
                                failure = ex
                            End Try
                        End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        Dim until = Date.Now.AddSeconds(120)
        Do While Form Is Nothing AndAlso ui.IsAlive AndAlso Date.Now < until
            Thread.Sleep(200)
            Form = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault(Function(f) f.IsHandleCreated AndAlso f.Visible)
        Loop
        Assert.True(Form IsNot Nothing, "no main window; " & If(failure?.ToString, ""))
    End Sub

    ''' <summary>
    ''' Main holds its single-instance mutex until its process ends; the thread of an earlier window of this test
    ''' run has ended with it. Taking the abandoned mutex over and releasing it frees it for this start.
    ''' </summary>
    Private Shared Sub FreeLeftMutex()
        Using m As New Mutex(False, MutexName())
            Try
                If m.WaitOne(0, False) Then m.ReleaseMutex()
            Catch ex As AbandonedMutexException
                m.ReleaseMutex()
            End Try
        End Using
    End Sub

    ''' <summary>The name of Main's mutex: Application.ProductName as Mono gives it to the program (its product, else the
    ''' last part of its entry point's namespace); called from here it would name this test assembly's instead.</summary>
    Private Shared Function MutexName() As String
        Dim prog = GetType(AppMgr).Assembly
        Dim product = prog.GetCustomAttributes(GetType(AssemblyProductAttribute), True).Cast(Of AssemblyProductAttribute).FirstOrDefault()?.Product
        If Not String.IsNullOrEmpty(product) Then Return product
        Dim ns = prog.EntryPoint.DeclaringType.Namespace
        Return ns.Substring(ns.LastIndexOf("."c) + 1)
    End Function

    ''' <summary>A control, component or field of the main window by its name.</summary>
    Friend Function Member(name As String) As Object
        Const flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p = GetType(FrmMain).GetProperty(name, flags)
        If p IsNot Nothing Then Return p.GetValue(Form)
        Return GetType(FrmMain).GetField(name, flags).GetValue(Form)
    End Function

    ''' <summary>
    ''' Runs code on the window's UI thread, as a click does: under the culture the program set there
    ''' (Invoke would otherwise carry the calling thread's culture along).
    ''' </summary>
    Friend Sub OnUi(action As Action)
        Using ExecutionContext.SuppressFlow()
            Form.Invoke(action)
        End Using
    End Sub

    Friend Function OnUi(Of T)(func As Func(Of T)) As T
        Using ExecutionContext.SuppressFlow()
            Return CType(Form.Invoke(func), T)
        End Using
    End Function

    ''' <summary>
    ''' Runs code on the UI thread as a click does and answers the message boxes it shows in turn with
    ''' answers (the last answer for all further boxes, OK when none is given); returns their texts.
    ''' </summary>
    Friend Function OnUiAnswering(action As Action, ParamArray answers() As DialogResult) As List(Of String)
        Dim texts As New List(Of String), answered As New HashSet(Of Form)
        Dim running As IAsyncResult
        Using ExecutionContext.SuppressFlow()
            running = Form.BeginInvoke(action)
        End Using
        Dim until = Date.Now.AddSeconds(120)
        Do Until running.IsCompleted
            Assert.True(Date.Now < until, "the action did not end; boxes: " & String.Join(" | ", texts))
            Thread.Sleep(100)
            OnUi(Sub()
                     For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso Not answered.Contains(f)).ToList()
                         answered.Add(box)
                         ' Mono's message box form keeps its text in a field of its own.
                         texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                         box.DialogResult = If(answers.Length = 0, DialogResult.OK, answers(Math.Min(texts.Count, answers.Length) - 1))
                     Next
                 End Sub)
        Loop
        Return texts
    End Function

    ''' <summary>Closes the window; the program ends as it does when the user closes it.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Invoke(Sub() Form.Close())
        Assert.True(ui.Join(60000), "the program did not end after its main window closed")
        Assert.Null(failure)
    End Sub
End Class
