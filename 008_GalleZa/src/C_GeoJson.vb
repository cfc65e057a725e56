' Converts between GeoJSON and the program's point lists in both directions. For reading,
' ParseGeometryGeojson accepts text or UTF-8 bytes and checks the top-level "type". It sends a
' FeatureCollection, a single Feature or a bare geometry down to ParseGeometry, which fills a
' GeoFeature's point list using one helper per geometry kind, and every feature is added to the
' GeometryParsingResult passed through the calls. For writing, CreateGeometryGeojson turns
' DataRows into Point or Polygon features, with the row's columns as properties, and serializes
' the collection to UTF-8 JSON. Most helpers swallow their own exceptions, so a bad part is
' dropped instead of failing the whole call.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class C_GeoJson

    ''' <summary>
    ''' Success becomes True once the dispatch finishes, even if single features were skipped by
    ''' their own error handling. An unknown or missing type returns early with Success False and
    ''' the type echoed in ErrorMessage, which is blank when the key is absent.
    ''' </summary>
    Public Function ParseGeometryGeojson(ByVal geometryJson As String) As GeometryParsingResult
        Dim result As New GeometryParsingResult() With {
            .Features = New List(Of GeoFeature)(),
            .Success = False
        }

        Try
            Dim geoJson As JObject = JObject.Parse(geometryJson)
            Dim type As String = geoJson("type")?.ToString()

            Select Case type
                Case "FeatureCollection"
                    ParseFeatureCollection(geoJson, result)
                Case "Feature"
                    ParseSingleFeature(geoJson, result)
                ' Bare geometries carry no properties. ParseGeometryDirect has no Try of its own,
                ' so an error there reaches the Catch below and marks the whole call failed.
                Case "Point", "Polygon", "MultiPoint", "MultiPolygon", "LineString"
                    ParseGeometryDirect(geoJson, result)
                Case Else
                    result.ErrorMessage = $"Unsupported GeoJSON type: {type}"
                    Return result
            End Select

            result.Success = True

        Catch ex As Exception
            result.ErrorMessage = $"Error parsing geometry: {ex.Message}"
            result.Success = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Decodes the bytes as UTF-8 and delegates to the text overload, whose result replaces the one
    ''' built here. Null or zero-length input is rejected before decoding.
    ''' </summary>
    Public Function ParseGeometryGeojson(ByVal geometryBytes As Byte()) As GeometryParsingResult
        Dim result As New GeometryParsingResult() With {
            .Features = New List(Of GeoFeature)(),
            .Success = False
        }

        Try
            If geometryBytes Is Nothing OrElse geometryBytes.Length = 0 Then
                result.ErrorMessage = "Geometry bytes are null or empty"
                Return result
            End If

            Dim geometryJson As String = System.Text.Encoding.UTF8.GetString(geometryBytes)
            result = ParseGeometryGeojson(geometryJson)

        Catch ex As Exception
            result.ErrorMessage = $"Error parsing geometry: {ex.Message}"
            result.Success = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Each row needs GEO_BINARY and SRID columns. A row is left out when its converted object is
    ''' empty or its GeoTyp is neither POINT nor POLYGON, and only the first geo element of each
    ''' object is used. Returns Nothing when no row yields a feature, otherwise the UTF-8 bytes of a
    ''' FeatureCollection.
    ''' </summary>
    Public Function CreateGeometryGeojson(lRows As List(Of DataRow)) As Byte()
        Dim geoFeatures As New List(Of Object)()
        ' 4326 is the EPSG code for WGS84, matching the Wgs84_ coordinate fields that
        ' CreateFeature reads.
        Dim geoData As New C_GeoData(4326)

        For Each dr In lRows
            Dim geoObj As GeoObject = geoData.ConvertToWGS84(dr("GEO_BINARY"), dr("SRID"))
            If Not geoObj.IsEmpty Then
                If geoObj.GeoTyp = "POINT" Then
                    Dim pointFeature = CreateFeature("POINT", geoObj.GeoElements(0).geoPoints, dr)
                    ' CreateFeature returns Nothing when it fails, so a failed row is dropped
                    ' without notice.
                    If pointFeature IsNot Nothing Then
                        geoFeatures.Add(pointFeature)
                    End If
                ElseIf geoObj.GeoTyp = "POLYGON" Then
                    Dim polygonFeature = CreateFeature("POLYGON", geoObj.GeoElements(0).geoPoints, dr)
                    If polygonFeature IsNot Nothing Then
                        geoFeatures.Add(polygonFeature)
                    End If
                End If
            End If
        Next

        If geoFeatures.Count > 0 Then
            ' Anonymous type property names serialize exactly as written, which produces the
            ' lowercase "type" and "features" keys.
            Dim featureCollection = New With {
                .type = "FeatureCollection",
                .features = geoFeatures.ToArray()
            }
            Return ConvertGeoJsonToBytes(featureCollection)
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' A serialization failure returns Nothing, the same value CreateGeometryGeojson returns when
    ''' it has no features.
    ''' </summary>
    Private Function ConvertGeoJsonToBytes(ByVal geoJsonObject As Object) As Byte()
        Try
            Dim json As String = JsonConvert.SerializeObject(geoJsonObject)
            Return System.Text.Encoding.UTF8.GetBytes(json)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one anonymous Feature object. Any exception, for example an empty point list for a
    ''' POINT, returns Nothing instead.
    ''' </summary>
    Private Function CreateFeature(geometryType As String, points As List(Of GeoPoint), dr As DataRow) As Object
        Try

            Dim geometry As Object = Nothing
            Select Case geometryType.ToUpper()
                Case "POINT"
                    geometry = New With {
                        .type = "Point",
                        .coordinates = {points(0).Wgs84_Longit, points(0).Wgs84_Latit}
                    }
                Case "POLYGON"
                    ' With fewer than three points, or with a type other than POINT or POLYGON,
                    ' geometry stays Nothing and the feature is still returned with a null
                    ' geometry.
                    If points IsNot Nothing AndAlso points.Count >= 3 Then
                        Dim coordinates As New List(Of Double())
                        For Each point In points
                            coordinates.Add({point.Wgs84_Longit, point.Wgs84_Latit})
                        Next

                        Dim firstPoint = points(0)
                        Dim lastPoint = points(points.Count - 1)
                        ' Closes the ring: points A, B, C with A different from C become A, B, C,
                        ' A. A list that is already closed is left as it is.
                        If firstPoint.Wgs84_Latit <> lastPoint.Wgs84_Latit OrElse firstPoint.Wgs84_Longit <> lastPoint.Wgs84_Longit Then
                            coordinates.Add({firstPoint.Wgs84_Longit, firstPoint.Wgs84_Latit})
                        End If

                        geometry = New With {
                            .type = "Polygon",
                            .coordinates = {coordinates.ToArray()}
                        }
                    End If
            End Select

            Dim properties As New Dictionary(Of String, Object)
            For Each column As DataColumn In dr.Table.Columns
                Select Case column.ColumnName
                    ' Key, geometry and bookkeeping columns are excluded. Every other non-null
                    ' column value becomes a property under its column name.
                    Case "USE_EXPORT", "ID", "ID_EUDR_PRODUZENT", "SRID", "GEO_BINARY", "TYP"
                    Case Else
                        Dim value As Object = dr(column.ColumnName)
                        If value IsNot Nothing AndAlso Not IsDBNull(value) Then
                            properties(column.ColumnName) = value
                        End If

                End Select
            Next

            Return New With {
                .type = "Feature",
                .geometry = geometry,
                .properties = properties
            }

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Features without a geometry are skipped. Any exception, such as a geometry without a type,
    ''' drops only this feature and leaves the rest of the collection intact.
    ''' </summary>
    Private Sub ParseSingleFeature(feature As JObject, result As GeometryParsingResult)
        Try

            Dim geometry As JObject = CType(feature("geometry"), JObject)
            Dim properties As JObject = CType(feature("properties"), JObject)

            If geometry IsNot Nothing Then
                Dim geoFeature As GeoFeature = ParseGeometry(geometry)

                If properties IsNot Nothing Then
                    geoFeature.Properties = ParseProperties(properties)
                End If

                result.Features.Add(geoFeature)

            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub ParseGeometryDirect(geoJson As JObject, result As GeometryParsingResult)
        Dim geoFeature As GeoFeature = ParseGeometry(geoJson)
        result.Features.Add(geoFeature)
    End Sub

    Private Sub ParseFeatureCollection(geoJson As JObject, result As GeometryParsingResult)
        ' A missing "features" key casts to Nothing and gives an empty but successful result.
        Dim features As JArray = CType(geoJson("features"), JArray)

        If features IsNot Nothing Then

            ' Each element must be a JObject. A non-object entry throws in the loop and fails the
            ' whole parse through the caller's Catch.
            For Each feature As JObject In features
                ParseSingleFeature(feature, result)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Returns a GeoFeature whose point and property collections are already created, so helpers
    ''' and callers can add to them. The raw coordinates token is kept in OriginalCoordinates, which
    ''' still holds the rings and parts that are dropped from Points. An unrecognised type leaves
    ''' Points empty.
    ''' </summary>
    Private Function ParseGeometry(geometry As JObject) As GeoFeature
        Dim feature As New GeoFeature() With {
            .Points = New List(Of GeoPoint)(),
            .Properties = New Dictionary(Of String, Object)()
        }

        feature.FeatureType = geometry("type")?.ToString()
        Dim coordinates As JToken = geometry("coordinates")

        feature.OriginalCoordinates = coordinates

        Select Case feature.FeatureType.ToUpper()
            Case "POINT"
                ParsePointCoordinates(coordinates, feature)
            Case "MULTIPOINT"
                ParseMultiPointCoordinates(coordinates, feature)
            Case "POLYGON"
                ParsePolygonCoordinates(coordinates, feature)
            Case "MULTIPOLYGON"
                ParseMultiPolygonCoordinates(coordinates, feature)
            Case "LINESTRING"
                ParseLineStringCoordinates(coordinates, feature)
        End Select

        Return feature
    End Function

    ''' <summary>
    ''' Reads [longitude, latitude] and passes them to GeoPoint latitude first. Extra values such as
    ''' altitude are ignored, and shorter arrays or non-numeric values add nothing.
    ''' </summary>
    Private Sub ParsePointCoordinates(coordinates As JToken, result As GeoFeature)

        Try
            Dim pointArray As JArray = CType(coordinates, JArray)
            If pointArray.Count >= 2 Then
                Dim longitude As Double = CDbl(pointArray(0))
                Dim latitude As Double = CDbl(pointArray(1))

                result.Points.Add(New GeoPoint(latitude, longitude))

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A malformed position ends the loop but keeps the points already added.
    ''' </summary>
    Private Sub ParseMultiPointCoordinates(coordinates As JToken, result As GeoFeature)

        Try
            Dim pointsArray As JArray = CType(coordinates, JArray)
            For Each pointToken As JArray In pointsArray
                If pointToken.Count >= 2 Then
                    Dim longitude As Double = CDbl(pointToken(0))
                    Dim latitude As Double = CDbl(pointToken(1))

                    result.Points.Add(New GeoPoint(latitude, longitude))

                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the exterior ring, the first array, is read; holes are ignored. The closing position
    ''' that repeats the first one is kept as a point.
    ''' </summary>
    Private Sub ParsePolygonCoordinates(coordinates As JToken, result As GeoFeature)

        Try
            Dim polygonArray As JArray = CType(coordinates, JArray)
            If polygonArray.Count > 0 Then
                Dim exteriorRing As JArray = CType(polygonArray(0), JArray)

                For Each pointToken As JArray In exteriorRing
                    If pointToken.Count >= 2 Then
                        Dim longitude As Double = CDbl(pointToken(0))
                        Dim latitude As Double = CDbl(pointToken(1))

                        result.Points.Add(New GeoPoint(latitude, longitude))

                    End If
                Next

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Flattens the exterior rings of all polygons into one point list, so the boundaries between
    ''' parts are lost in Points and survive only in OriginalCoordinates.
    ''' </summary>
    Private Sub ParseMultiPolygonCoordinates(coordinates As JToken, result As GeoFeature)

        Try
            Dim multiPolygonArray As JArray = CType(coordinates, JArray)
            For Each polygonToken As JArray In multiPolygonArray
                If polygonToken.Count > 0 Then
                    Dim exteriorRing As JArray = CType(polygonToken(0), JArray)

                    For Each pointToken As JArray In exteriorRing
                        If pointToken.Count >= 2 Then
                            Dim longitude As Double = CDbl(pointToken(0))
                            Dim latitude As Double = CDbl(pointToken(1))
                            result.Points.Add(New GeoPoint(latitude, longitude))
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds every position of the line in order, following the same per-position rules as the other
    ''' helpers.
    ''' </summary>
    Private Sub ParseLineStringCoordinates(coordinates As JToken, result As GeoFeature)
        Try
            Dim lineArray As JArray = CType(coordinates, JArray)
            For Each pointToken As JArray In lineArray
                If pointToken.Count >= 2 Then
                    Dim longitude As Double = CDbl(pointToken(0))
                    Dim latitude As Double = CDbl(pointToken(1))
                    result.Points.Add(New GeoPoint(latitude, longitude))

                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Converts each property token to a plain .NET value. A failing conversion stops the loop and
    ''' returns the entries gathered so far.
    ''' </summary>
    Private Function ParseProperties(properties As JObject) As Dictionary(Of String, Object)
        Dim propertiesDict As New Dictionary(Of String, Object)
        Try
            For Each prop As KeyValuePair(Of String, JToken) In properties
                propertiesDict(prop.Key) = prop.Value?.ToObject(Of Object)()
            Next
        Catch ex As Exception
        End Try
        Return propertiesDict
    End Function

End Class

''' <summary>
''' Parsed form of one feature: its points flattened in file order, its attributes and its raw
''' coordinate token.
''' </summary>
Public Class GeoFeature

    Public Property FeatureType As String
    Public Property Points As List(Of GeoPoint)
    Public Property Properties As Dictionary(Of String, Object)
    Public Property OriginalCoordinates As Object

End Class


''' <summary>
''' Success is True only when the top-level type was recognised and no exception escaped; otherwise
''' ErrorMessage is set.
''' </summary>
Public Class GeometryParsingResult
    Public Property Features As List(Of GeoFeature)
    Public Property Success As Boolean
    Public Property ErrorMessage As String
End Class
