' Reads a shapefile, reprojects its features to the SRID given at construction and returns its
' attribute table with two added columns per row: a SQL Server geometry expression and the
' geometry type. The source projection is looked up by name through C_GeoData, with 4326 used when
' the file's projection has no name. IsValid and ErrMessage report on the latest GetDataTable
' call, so read them after calling it.
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports System.Text.RegularExpressions

Public Class C_ShapeFile
    Private ReadOnly SRID As Integer

    Private _bolIsValid As Boolean = True
    Private _strErrMessage As String
    Private ReadOnly ShapeFilePath As String
    Private dataSHP As DataTable = Nothing

    Public Sub New(ByVal pStandardSRID As Integer, ByVal pStrShapeFile As String)
        SRID = pStandardSRID
        ShapeFilePath = pStrShapeFile
    End Sub

    Public ReadOnly Property IsValid As Boolean
        Get
            Return _bolIsValid
        End Get
    End Property

    Public ReadOnly Property ErrMessage As String
        Get
            Return _strErrMessage
        End Get
    End Property

    ''' <summary>
    ''' A non-finite Y in a feature's first coordinate is treated as a failed reprojection. The loop
    ''' stops, and only the empty schema is returned with IsValid False.
    ''' </summary>
    Public Function GetDataTable() As DataTable
        dataSHP = New DataTable
        Dim lstFieldNames As New List(Of String)
        Dim geoSHP As Shapefile = Shapefile.OpenFile(ShapeFilePath)
        Dim geoDat As New C_GeoData(SRID)

        _bolIsValid = True
        Dim srid_input As Integer = 4326
        If geoSHP.Projection.Name IsNot Nothing Then
            srid_input = C_GeoData.GetEPSGByName(geoSHP.Projection.Name)
        End If

        geoSHP.Projection = C_GeoData.GetProjection(srid_input)
        geoSHP.Reproject(ProjectionInfo.FromEpsgCode(SRID))
        dataSHP = geoSHP.DataTable.Copy
        dataSHP.Columns.Add("SQL_GEO", GetType(System.String))
        dataSHP.Columns.Add("GEO_TYP", GetType(System.String))

        For row As Integer = 0 To geoSHP.Features.Count - 1

            Dim strSQLGeo As String = geoSHP.Features(row).Geometry.AsText()
            ' Only WKT that contains a " Z(" marker is passed to ConvertTo2D.
            If strSQLGeo.ToString.Contains(" Z(") Then
                strSQLGeo = ConvertTo2D(strSQLGeo.ToString)
            End If

            ' Guards against features outnumbering attribute rows; any extra features get no row.
            If row <= dataSHP.Rows.Count - 1 Then
                ' Produces text such as geometry::STGeomFromText('POINT (1 2)', 4326 ).MakeValid
                ' () for use in a later SQL statement.
                dataSHP.Rows(row)("SQL_GEO") = "geometry::STGeomFromText('" & strSQLGeo & "', " & SRID & " )" & ".MakeValid () "
                dataSHP.Rows(row)("GEO_TYP") = geoSHP.Features(row).Geometry.GeometryType

                If geoSHP.Features(row).Geometry.Coordinates.Length > 0 AndAlso
                    (Double.IsNaN(geoSHP.Features(row).Geometry.Coordinates(0).Y) Or Double.IsInfinity(geoSHP.Features(row).Geometry.Coordinates(0).Y)) Then
                    _strErrMessage = "Invalid coordinate reference systems"
                    _bolIsValid = False
                    Exit For
                End If
            End If

        Next

        If _bolIsValid = False Then
            dataSHP = dataSHP.Clone
        End If

        Return dataSHP
    End Function
    ''' <summary>
    ''' Turns "POINT Z(10.5 20.25 3)" into "POINT(10.5 20.25)": the marker is removed and each
    ''' number triple loses its third value. A minus sign before the first number is kept because it
    ''' sits outside the match.
    ''' </summary>
    Private Function ConvertTo2D(wkt3D As String) As String
        Dim wkt2D As String = wkt3D.Replace(" Z(", "(")
        Dim pattern As String = "(\d+\.?\d*(?:[eE][+\-]?\d+)?)\s+(-?\d+\.?\d*(?:[eE][+\-]?\d+)?)\s+-?\d+\.?\d*(?:[eE][+\-]?\d+)?"
        Dim replacement As String = "$1 $2"
        wkt2D = Regex.Replace(wkt2D, pattern, replacement)
        Return wkt2D
    End Function

End Class
