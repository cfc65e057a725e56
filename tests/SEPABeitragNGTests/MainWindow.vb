Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Threading
Imports SEPA_Beitrag_NG
Imports WfpDAL

''' <summary>
''' The program started as its users start it (AppMgr.Main with a connection string, a user and an ACL)
''' on a UI thread of its own, for the tests that work through its main window; StartMain starts it with any command line.
''' </summary>
Friend Class MainWindow
    Implements IDisposable

    Friend ReadOnly Form As FrmMain
    Private ReadOnly ui As Thread
    Private failure As Exception

    Friend Sub New(connStr As String, Optional user As String = "2", Optional acl As String = "1")
        ui = StartMain(Sub(ex) failure = ex, connStr, user, acl)
        Dim until = Date.Now.AddSeconds(120)
        Do While Form Is Nothing AndAlso ui.IsAlive AndAlso Date.Now < until
            Thread.Sleep(200)
            Form = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault(Function(f) f.IsHandleCreated AndAlso f.Visible)
        Loop
        Assert.True(Form IsNot Nothing, "no main window; " & If(failure?.ToString, ""))
    End Sub

    ''' <summary>
    ''' Starts AppMgr.Main with the command line args on an STA thread of its own, as a start from a shell does;
    ''' failed gets what Main throws. When Main has ended, the thread lets go of the single-instance mutex and the
    ''' shared connection, as the end of a real run's process does, so the next start finds both free.
    ''' </summary>
    Friend Shared Function StartMain(failed As Action(Of Exception), ParamArray args() As String) As Thread
        Dim run As New Thread(Sub()
                                  Try
                                      ' Main reads its arguments from My.Application (one per thread).
                                      Dim app = GetType(AppMgr).Assembly.GetType("SEPA_Beitrag_NG.My.MyProject").
                                          GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                                      app.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).
                                          SetValue(app, New ReadOnlyCollection(Of String)(args))
                                      AppMgr.Main(Nothing)
                                  Catch ex As Exception
                                      failed(ex)
                                  Finally
                                      ' Main takes its mutex on this thread and keeps it until its process ends.
                                      Using m As New Mutex(False, MutexName())
                                          Try
                                              m.ReleaseMutex()
                                          Catch ex As ApplicationException
                                              ' Main ended before it took the mutex.
                                          End Try
                                      End Using
                                      C_Data.CloseConnection()
                                  End Try
                              End Sub)
        run.SetApartmentState(ApartmentState.STA)
        run.IsBackground = True
        run.Start()
        Return run
    End Function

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
        Dim count = 0
        Return OnUiAnswering(action, Function(box)
                                         If box.GetType().Name <> "MessageBoxForm" Then Return Nothing
                                         count += 1
                                         box.DialogResult = If(answers.Length = 0, DialogResult.OK, answers(Math.Min(count, answers.Length) - 1))
                                         ' Mono's message box form keeps its text in a field of its own.
                                         Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                     End Function)
    End Function

    ''' <summary>
    ''' Runs code on the UI thread as a click does and hands each window it shows (besides the main window) to
    ''' answer on the UI thread, until answer has taken it (returned its text); returns those texts.
    ''' </summary>
    Friend Function OnUiAnswering(action As Action, answer As Func(Of Form, String)) As List(Of String)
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
                     For Each f In Application.OpenForms.OfType(Of Form)().Where(Function(x) x IsNot Form AndAlso x.Visible AndAlso Not answered.Contains(x)).ToList()
                         Dim text = answer(f)
                         If text Is Nothing Then Continue For
                         answered.Add(f)
                         texts.Add(text)
                     Next
                 End Sub)
        Loop
        Return texts
    End Function

    ''' <summary>Checks every fee type in the tree and clicks the first, as the user does: the journal of the chosen FBG
    ''' reloads. Returns the journal, with all its rows selected when selectAll.</summary>
    Friend Function ShowJournal(Optional selectAll As Boolean = False) As DevExpress.XtraGrid.Views.Grid.GridView
        Return OnUi(Function()
                        Dim tree = CType(Member("tlRechJournal"), DevExpress.XtraTreeList.TreeList)
                        For Each n As DevExpress.XtraTreeList.Nodes.TreeListNode In tree.Nodes(0).Nodes
                            n.Checked = True
                        Next
                        tree.FocusedNode = tree.Nodes(0).Nodes(0)
                        GetType(FrmMain).GetMethod("tlRechJournal_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Nothing, EventArgs.Empty})
                        Dim gv = CType(Member("gvJournal"), DevExpress.XtraGrid.Views.Grid.GridView)
                        For h = 0 To If(selectAll, gv.RowCount - 1, -1)
                            gv.SelectRow(h)
                        Next
                        Return gv
                    End Function)
    End Function

    ''' <summary>The first visible window of type T (that match accepts) once it has opened.</summary>
    Friend Function WaitFor(Of T As Form)(Optional match As Func(Of T, Boolean) = Nothing) As T
        Dim until = Date.Now.AddSeconds(60)
        Do
            Dim f = OnUi(Function() Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso (match Is Nothing OrElse match(x))))
            If f IsNot Nothing Then Return f
            Assert.True(Date.Now < until, "no window " & GetType(T).Name & " opened")
            Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>Closes the window; the program ends as it does when the user closes it.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Invoke(Sub() Form.Close())
        Assert.True(ui.Join(60000), "the program did not end after its main window closed")
        Assert.Null(failure)
    End Sub
End Class
