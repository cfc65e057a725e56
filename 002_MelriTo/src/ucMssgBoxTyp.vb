''' <summary>
''' Values equal the MsgBoxStyle flags, so button, icon and default-button members combine with Or.
''' </summary>
Public Enum ucMssgBoxTyp
    Sicher = 4
    SicherAbrech = 3
    Fehler = 16
    Info = 64
    DefaultButtonNo = 256
    DefaultButtonCancel = 512
End Enum
