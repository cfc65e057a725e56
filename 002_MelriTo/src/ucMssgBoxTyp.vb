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
    ' Names the callers use for the same flags.
    OK = 0
    msgOKOnly = 0
    Critical = 16
    Criticle = 16
    [Error] = 16
    Err = 16
    msgError = 16
    ucCritical = 16
    Exclamation = 48
    Information = 64
    msgInformation = 64
    ucInformation = 64
    Message = 64
End Enum
