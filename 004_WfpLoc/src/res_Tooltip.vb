Namespace My.Resources

    ''' <summary>
    ''' The tooltip images of the part. The image files are not in the repository, so each is a
    ''' blank placeholder of its size.
    ''' </summary>
    Friend Module res_Tooltip
        Private _Weitere_Infos24x24 As System.Drawing.Bitmap

        Friend ReadOnly Property Weitere_Infos24x24 As System.Drawing.Bitmap
            Get
                If _Weitere_Infos24x24 Is Nothing Then _Weitere_Infos24x24 = New System.Drawing.Bitmap(24, 24)
                Return _Weitere_Infos24x24
            End Get
        End Property
    End Module
End Namespace
