''' <summary>
''' Base for document file handlers: a subclass implements ConvertFile for a form, while this class
''' keeps the target folder and offers helpers for it. PathDokInFilesystem holds the folder without
''' a trailing backslash, and IsFileSystem reports whether one is set. CheckPath makes sure the
''' folder exists and is writable, and RestoreFile writes a byte array to a file. Both report
''' failures in a message box and return False.
''' </summary>
Public MustInherit Class C_Dok_File
    Private _PathDokInFilesystem As String
    ''' <summary>
    ''' Loaded once when each instance is constructed and exposed unchanged through ColString.
    ''' </summary>
    Private ReadOnly _ColString As Collection = WfpLoc.C_Loc.LoadColString(0, "205,311,2608,2609")
    Public MustOverride Sub ConvertFile(ByRef meform As Form)

    Public ReadOnly Property ColString() As Collection
        Get
            Return _ColString
        End Get
    End Property


    Public Property PathDokInFilesystem() As String
        Get
            Return _PathDokInFilesystem
        End Get
        Set(ByVal Value As String)
            _PathDokInFilesystem = Value
            ' Strips one trailing backslash, e.g. "C:\Dok\" becomes "C:\Dok", so callers can
            ' append "\" and a file name. A second backslash would remain.
            If Right(_PathDokInFilesystem, 1) = "\" Then _PathDokInFilesystem = Mid(_PathDokInFilesystem, 1, Len(_PathDokInFilesystem) - 1)
        End Set
    End Property

    Public ReadOnly Property IsFileSystem() As Boolean
        Get
            ' An unset path is Nothing, which VB compares equal to "", so this is False too.
            Return (PathDokInFilesystem <> "")
        End Get
    End Property
    Protected Function CheckPath(ByVal strPath As String) As Boolean
        Dim ret As Boolean = False

        ' Returns True only when the folder exists or was created and a probe file could then be
        ' written and deleted. If creation fails, the probe is skipped.
        If Not System.IO.Directory.Exists(strPath) Then
            Try
                System.IO.Directory.CreateDirectory(strPath)
                ret = True
            Catch ex As Exception
                Call MelriTo.C_MssgBox.ucMssgBox("Fehler: " & vbCrLf & vbCrLf & "Path: " & strPath.ToString & vbCrLf & vbCrLf & ex.Message, MelriTo.ucMssgBoxTyp.Err)
                Call MelriTo.C_MssgBox.Meldung("FE-GL-58{" & IIf(System.IO.Directory.Exists(strPath) = False, vbCrLf & strPath, "") & "}", MelriTo.ucMssgBoxTyp.Err)
            End Try
        Else
            ret = True
        End If

        If ret Then
            'Check ob schreiben erlaubt
            Try
                System.IO.File.AppendText(strPath & "\testdruckwrite.txt").Close()
                System.IO.File.Delete(strPath & "\testdruckwrite.txt")
            Catch ex As Exception
                Call MelriTo.C_MssgBox.ucMssgBox("Fehler: keine rechte für schreiben." & vbCrLf & vbCrLf & "Path: " & strPath.ToString & vbCrLf & vbCrLf & ex.Message, MelriTo.ucMssgBoxTyp.Err)
                ret = False
            End Try
        End If
        Return ret
    End Function

    Protected Function RestoreFile(ByVal fileName As String, ByRef FileData As Byte()) As Boolean
        Dim ret As Boolean = False
        Try
            'only when file exists
            If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)
            ' The old file is deleted first and the whole array is written. Any exception,
            ' including a Nothing array, leads to the message and False.
            Using fs As New System.IO.FileStream(fileName, System.IO.FileMode.Create)
                fs.Write(FileData, 0, FileData.Length)
                fs.Close()
            End Using
            ret = True
        Catch ex As Exception
            Call MelriTo.C_MssgBox.ucMssgBox("Fehler: " & vbCrLf & vbCrLf & "Path: " & fileName & vbCrLf & vbCrLf & ex.Message, MelriTo.ucMssgBoxTyp.Err)
        End Try
        Return ret
    End Function

End Class
