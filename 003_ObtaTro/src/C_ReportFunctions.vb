Imports DevExpress.Data.Filtering

''' <summary>
''' Kaufmännisches Runden für Ausdrücke in Berichten: RoundKfm(Wert, Stellen). Halbe Werte werden
''' wie in SQL Server von der Null weg gerundet, z.B. 2.345 mit 2 Stellen ergibt 2.35.
''' Ohne Stellenangabe wird auf ganze Zahlen gerundet. NULL bleibt NULL.
''' </summary>
Public Class MidetorRoundFunction
    Implements ICustomFunctionOperator

    Public ReadOnly Property Name As String Implements ICustomFunctionOperator.Name
        Get
            Return "RoundKfm"
        End Get
    End Property

    Public Function Evaluate(ParamArray operands() As Object) As Object Implements ICustomFunctionOperator.Evaluate
        If operands Is Nothing OrElse operands.Length = 0 Then Return Nothing
        If operands(0) Is Nothing OrElse Convert.IsDBNull(operands(0)) Then Return Nothing
        Dim stellen As Integer = 0
        If operands.Length > 1 AndAlso operands(1) IsNot Nothing AndAlso Not Convert.IsDBNull(operands(1)) Then stellen = CInt(operands(1))
        Return Math.Round(CDec(operands(0)), stellen, MidpointRounding.AwayFromZero)
    End Function

    Public Function ResultType(ParamArray operands() As Type) As Type Implements ICustomFunctionOperator.ResultType
        Return GetType(Decimal)
    End Function
End Class

''' <summary>
''' Zusatztext eines Belegs (RTF, als Text oder als varbinary) als reiner Text für ein Textfeld des
''' Berichts: RtfZustext([ZUS_TEXT_RTF1]). Text, der kein RTF ist, kommt unverändert zurück.
''' </summary>
Public Class MidetorRtfZustextFunction
    Implements ICustomFunctionOperator

    Public ReadOnly Property Name As String Implements ICustomFunctionOperator.Name
        Get
            Return "RtfZustext"
        End Get
    End Property

    Public Function Evaluate(ParamArray operands() As Object) As Object Implements ICustomFunctionOperator.Evaluate
        If operands Is Nothing OrElse operands.Length = 0 Then Return ""
        Dim strRtf As String = MidetorRtfVarbinaryFunction.RtfText(operands(0))
        If Not strRtf.TrimStart.StartsWith("{\rtf") Then Return strRtf
        Using rtb As New RichTextBox
            rtb.Rtf = strRtf
            Return rtb.Text
        End Using
    End Function

    Public Function ResultType(ParamArray operands() As Type) As Type Implements ICustomFunctionOperator.ResultType
        Return GetType(String)
    End Function
End Class

''' <summary>
''' RTF-Inhalt einer varbinary-Spalte als RTF-Text, z.B. für die Rtf-Eigenschaft eines
''' RichText-Felds: RtfVarbinary([ZUS_TEXT_RTF1]). NULL ergibt einen leeren Text.
''' </summary>
Public Class MidetorRtfVarbinaryFunction
    Implements ICustomFunctionOperator

    Public ReadOnly Property Name As String Implements ICustomFunctionOperator.Name
        Get
            Return "RtfVarbinary"
        End Get
    End Property

    Public Function Evaluate(ParamArray operands() As Object) As Object Implements ICustomFunctionOperator.Evaluate
        If operands Is Nothing OrElse operands.Length = 0 Then Return ""
        Return RtfText(operands(0))
    End Function

    Public Function ResultType(ParamArray operands() As Type) As Type Implements ICustomFunctionOperator.ResultType
        Return GetType(String)
    End Function

    ' Byte-Arrays werden mit der Systemcodierung gelesen, in der das RTF gespeichert wurde.
    Friend Shared Function RtfText(value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return ""
        If TypeOf value Is Byte() Then Return System.Text.Encoding.Default.GetString(CType(value, Byte()))
        Return value.ToString
    End Function
End Class
