Imports CalbeTra

Public Class MdiTests

    <Fact>
    Public Sub HostClosesWithItsLastChildOnlyWhenAsked()
        Using host As New Form With {.IsMdiContainer = True}
            Dim journal As New Form With {.MdiParent = host}
            Dim other As New Form With {.MdiParent = host}
            Dim closeHost = False
            ' Each child passes its own window handle to MDIFormClose. The lambda captures
            ' closeHost, so the value read is the one current when that child closes.
            AddHandler journal.FormClosing, Sub() MDIFormClose(journal.Handle, closeHost, 0)
            AddHandler other.FormClosing, Sub() MDIFormClose(other.Handle, closeHost, 0)
            host.Show() : journal.Show() : other.Show()

            ' With closeHost False, closing one child leaves the host open.
            journal.Close()               ' as the program calls it: the host stays
            ' DoEvents runs the pending window messages so the close has taken effect before the
            ' check.
            Application.DoEvents()
            Assert.True(host.Visible)

            closeHost = True
            ' other is now the last child, and with the flag set the host is expected to be
            ' disposed.
            other.Close()
            Application.DoEvents()
            Assert.True(host.IsDisposed)
        End Using
    End Sub

End Class
