' Json.NET converter for MemoryStream values and any subclass. Writing takes the stream's bytes;
' reading builds a new stream from them.
Imports System.IO
Imports Newtonsoft.Json

Public Class MemoryStreamJsonConverter
    Inherits JsonConverter

    Public Overrides Function CanConvert(objectType As Type) As Boolean
        Return GetType(MemoryStream).IsAssignableFrom(objectType)
    End Function

    Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
        ' Daten werden als Byte-Array gespeichert und wieder geladen
        Dim data As Byte() = serializer.Deserialize(Of Byte())(reader)
        ' A JSON null becomes an empty stream instead of Nothing. A stream built on an array has a
        ' fixed size and cannot grow.
        If data Is Nothing Then
            Return New MemoryStream()
        Else
            Return New MemoryStream(data)
        End If

    End Function

    Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
        ' ToArray copies the whole content, whatever the current Position, and Json.NET writes a
        ' byte array as a base64 string.
        Dim data As Byte() = DirectCast(value, MemoryStream).ToArray()
        serializer.Serialize(writer, data)
    End Sub
End Class
