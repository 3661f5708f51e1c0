Imports NORNERIO.MultiBaseCS.Forms
Imports NetTopologySuite.Geometries

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Spatial filter of observations: marks in the filter table (Database.FilterTable) every
    ''' observation whose WGS 84 point (xWGS84/yWGS84) lies in one of the given geometries.
    ''' </summary>
    Public Class clsSpatialQuery_Daten

        Private ReadOnly _App As clsApplication
        Private ReadOnly _Geometrien As New List(Of Geometry)

        ''' <summary>Only these observations are tested by Filter_All_GUID_Daten.</summary>
        Public Property GUID_Daten As clsGUIDCollection

        Public Sub New(oApp As clsApplication)
            _App = oApp
        End Sub

        ''' <summary>Adds a filter geometry; it must be in WGS 84 (EPSG 4326).</summary>
        Public Sub AddGeometry(oGeometry As Geometry, EPSG As Integer, Puffer As Double)
            If oGeometry Is Nothing Then Return
            If EPSG <> 4326 Then Throw New ArgumentException("Filtergeometrien müssen in WGS 84 (EPSG 4326) vorliegen.")
            _Geometrien.Add(If(Puffer > 0, oGeometry.Buffer(Puffer), oGeometry))
        End Sub

        ''' <summary>Empties the filter table.</summary>
        Public Sub ClearFilterTable()
            _App.CreateFilterTables()
            DbExecute(_App, "DELETE FROM " & _App.Database.FilterTable)
        End Sub

        ''' <summary>Tests all observations of the database.</summary>
        Public Function Filter_Database() As Boolean
            Return Filter(Nothing)
        End Function

        ''' <summary>Tests the observations of GUID_Daten.</summary>
        Public Function Filter_All_GUID_Daten() As Boolean
            If GUID_Daten Is Nothing Then Return False
            Return Filter(New HashSet(Of String)(GUID_Daten.GUIDs, StringComparer.OrdinalIgnoreCase))
        End Function

        Private Function Filter(Nur As HashSet(Of String)) As Boolean
            If _Geometrien.Count = 0 Then Return False
            Dim Fabrik As New GeometryFactory(New PrecisionModel(), 4326)
            Dim Treffer As New List(Of String)
            For Each r As DataRow In DbQuery(_App, "SELECT GUID_Daten, xWGS84, yWGS84 FROM tblDaten WHERE xWGS84 IS NOT NULL AND yWGS84 IS NOT NULL").Rows
                Dim g As String = r(0).ToString
                If Nur IsNot Nothing AndAlso Not Nur.Contains(g) Then Continue For
                Dim p = Fabrik.CreatePoint(New Coordinate(Convert.ToDouble(r(1)), Convert.ToDouble(r(2))))
                If _Geometrien.Any(Function(f) f.Covers(p)) Then Treffer.Add(g)
            Next
            For Each g In Treffer
                DbExecute(_App, "INSERT INTO " & _App.Database.FilterTable & " (GUID_Daten, Flag_Filter) VALUES (@g, 1)", "@g", g)
            Next
            Return True
        End Function

    End Class

End Namespace
