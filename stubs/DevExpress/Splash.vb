' Stand-in for DevExpress (not served by any registry): DevExpress.XtraSplashScreen and DevExpress.XtraWaitForm,
' a small "please wait" window with a caption and a description.
Imports System.ComponentModel

Namespace DevExpress.XtraWaitForm

    ''' <summary>A small borderless window with a caption, a description and a running bar.</summary>
    Public Class WaitForm
        Inherits System.Windows.Forms.Form

        Private ReadOnly _caption As New System.Windows.Forms.Label With {.Dock = DockStyle.Top, .Height = 24,
                                                                          .Font = New Font(System.Windows.Forms.Control.DefaultFont.FontFamily, 10, FontStyle.Bold)}
        Private ReadOnly _description As New System.Windows.Forms.Label With {.Dock = DockStyle.Top, .Height = 22}
        Private ReadOnly _bar As New ProgressBar With {.Dock = DockStyle.Bottom, .Height = 12, .Style = ProgressBarStyle.Marquee}

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedSingle
            ControlBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(300, 72)
            Padding = New Padding(10, 6, 10, 8)
            TopMost = True
            Controls.Add(_bar)
            Controls.Add(_description)
            Controls.Add(_caption)
            _caption.Text = "Bitte warten"
            _description.Text = "Wird geladen..."
        End Sub

        Public Overridable Sub SetCaption(caption As String)
            _caption.Text = caption
            _caption.Refresh()
        End Sub

        Public Overridable Sub SetDescription(description As String)
            _description.Text = description
            _description.Refresh()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraSplashScreen

    ''' <summary>
    ''' Shows one wait window at a time (on the calling thread). Default is the manager of the window that is
    ''' open, Nothing when none is.
    ''' </summary>
    Public Class SplashScreenManager
        Inherits Component

        Private Shared _default As SplashScreenManager
        Private _form As System.Windows.Forms.Form

        Public Shared ReadOnly Property [Default] As SplashScreenManager
            Get
                Return _default
            End Get
        End Property

        Public Shared Sub ShowDefaultWaitForm(caption As String, description As String)
            Dim f As New XtraWaitForm.WaitForm
            f.SetCaption(caption)
            f.SetDescription(description)
            Open(f, Nothing)
        End Sub

        ''' <summary>Shows a window of the given type (a Form; a WaitForm takes caption and description).</summary>
        Public Shared Sub ShowForm(parentForm As System.Windows.Forms.Form, type As Type, useFadeIn As Boolean, useFadeOut As Boolean, throwExceptionIfAlreadyOpened As Boolean)
            If _default IsNot Nothing Then
                If throwExceptionIfAlreadyOpened Then Throw New InvalidOperationException("The splash form has already been opened.")
                Return
            End If
            Dim f = TryCast(Activator.CreateInstance(type), System.Windows.Forms.Form)
            If f Is Nothing Then f = New XtraWaitForm.WaitForm
            ' useFadeIn and useFadeOut are ignored, so the window appears and closes at once,
            ' whereas DevExpress fades the splash form in and out when they are True.
            Open(f, parentForm)
        End Sub

        Private Shared Sub Open(f As System.Windows.Forms.Form, parentForm As System.Windows.Forms.Form)
            CloseForm(False)
            Dim m As New SplashScreenManager With {._form = f}
            If parentForm IsNot Nothing AndAlso parentForm.Visible Then
                f.StartPosition = FormStartPosition.Manual
                f.Location = New Point(parentForm.Left + (parentForm.Width - f.Width) \ 2, parentForm.Top + (parentForm.Height - f.Height) \ 2)
            End If
            f.Show()
            f.Refresh()
            _default = m
        End Sub

        Public Shared Sub CloseForm(throwExceptionIfAlreadyClosed As Boolean)
            Dim m = _default
            If m Is Nothing Then
                If throwExceptionIfAlreadyClosed Then Throw New InvalidOperationException("Splash Form has already been closed.")
                Return
            End If
            _default = Nothing
            If m._form IsNot Nothing AndAlso Not m._form.IsDisposed Then
                m._form.Close()
                m._form.Dispose()
            End If
            m._form = Nothing
        End Sub

        Public Shared Sub CloseDefaultWaitForm()
            CloseForm(False)
        End Sub

        Public Sub SetWaitFormCaption(caption As String)
            Dim w = TryCast(_form, XtraWaitForm.WaitForm)
            If w IsNot Nothing Then w.SetCaption(caption) Else If _form IsNot Nothing Then _form.Text = caption
        End Sub

        Public Sub SetWaitFormDescription(description As String)
            Dim w = TryCast(_form, XtraWaitForm.WaitForm)
            If w IsNot Nothing Then w.SetDescription(description)
        End Sub
    End Class

End Namespace
