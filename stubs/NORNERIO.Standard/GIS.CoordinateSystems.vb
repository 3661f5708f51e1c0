' Stand-in for the maker's general library: NORNERIO.Standard.GIS.clsCoordinateSystems (known EPSG systems, .prj files,
' coordinate conversion through ProjNET).
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace NORNERIO.Standard.GIS

    Public Class clsCoordinateSystems

        ''' <summary>Coordinate systems the program knows; the value is the EPSG code.</summary>
        Public Enum eKnownEPSGSystems
            WGS_84 = 4326
            ETRS89 = 4258
            WGS_84_Pseudo_Mercator = 3857
            ETRS89_UTM32N = 25832
            ETRS89_UTM33N = 25833
            DHDN_GK3 = 31467
            DHDN_GK4 = 31468
            ETRS89_LAEA = 3035
        End Enum

        Private Const cETRS89 As String = "GEOGCS[""ETRS89"",DATUM[""European_Terrestrial_Reference_System_1989"",SPHEROID[""GRS 1980"",6378137,298.257222101,AUTHORITY[""EPSG"",""7019""]],TOWGS84[0,0,0,0,0,0,0],AUTHORITY[""EPSG"",""6258""]],PRIMEM[""Greenwich"",0,AUTHORITY[""EPSG"",""8901""]],UNIT[""degree"",0.0174532925199433,AUTHORITY[""EPSG"",""9122""]],AUTHORITY[""EPSG"",""4258""]]"
        Private Const cDHDN As String = "GEOGCS[""DHDN"",DATUM[""Deutsches_Hauptdreiecksnetz"",SPHEROID[""Bessel 1841"",6377397.155,299.1528128,AUTHORITY[""EPSG"",""7004""]],TOWGS84[598.1,73.7,418.2,0.202,0.045,-2.455,6.7],AUTHORITY[""EPSG"",""6314""]],PRIMEM[""Greenwich"",0,AUTHORITY[""EPSG"",""8901""]],UNIT[""degree"",0.0174532925199433,AUTHORITY[""EPSG"",""9122""]],AUTHORITY[""EPSG"",""4314""]]"

        Private Shared Function TM(Name As String, Geo As String, CentralMeridian As Double, Scale As Double, FalseEasting As Double, Code As Integer) As String
            Return "PROJCS[""" & Name & """," & Geo & ",PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian""," &
                   CentralMeridian.ToString(Globalization.CultureInfo.InvariantCulture) & "],PARAMETER[""scale_factor""," & Scale.ToString(Globalization.CultureInfo.InvariantCulture) &
                   "],PARAMETER[""false_easting""," & FalseEasting.ToString(Globalization.CultureInfo.InvariantCulture) & "],PARAMETER[""false_northing"",0],UNIT[""metre"",1,AUTHORITY[""EPSG"",""9001""]],AXIS[""Easting"",EAST],AXIS[""Northing"",NORTH],AUTHORITY[""EPSG"",""" & Code & """]]"
        End Function

        ''' <summary>The WKT of a known EPSG code ("" if unknown).</summary>
        Public Shared Function GetWKT(EPSG As Integer) As String
            Select Case EPSG
                Case 4326 : Return GeographicCoordinateSystem.WGS84.WKT
                Case 3857 : Return ProjectedCoordinateSystem.WebMercator.WKT
                Case 4258 : Return cETRS89
                Case 25832 : Return TM("ETRS89 / UTM zone 32N", cETRS89, 9, 0.9996, 500000, 25832)
                Case 25833 : Return TM("ETRS89 / UTM zone 33N", cETRS89, 15, 0.9996, 500000, 25833)
                Case 31467 : Return TM("DHDN / 3-degree Gauss-Kruger zone 3", cDHDN, 9, 1, 3500000, 31467)
                Case 31468 : Return TM("DHDN / 3-degree Gauss-Kruger zone 4", cDHDN, 12, 1, 4500000, 31468)
                Case 3035
                    Return "PROJCS[""ETRS89 / LAEA Europe""," & cETRS89 & ",PROJECTION[""Lambert_Azimuthal_Equal_Area""],PARAMETER[""latitude_of_center"",52],PARAMETER[""longitude_of_center"",10],PARAMETER[""false_easting"",4321000],PARAMETER[""false_northing"",3210000],UNIT[""metre"",1,AUTHORITY[""EPSG"",""9001""]],AUTHORITY[""EPSG"",""3035""]]"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>The ProjNET coordinate system of a known EPSG code.</summary>
        Public Shared Function GetCoordinateSystem(EPSG As Integer) As CoordinateSystem
            Select Case EPSG
                Case 4326 : Return GeographicCoordinateSystem.WGS84
                Case 3857 : Return ProjectedCoordinateSystem.WebMercator
            End Select
            Dim wkt As String = GetWKT(EPSG)
            If wkt = "" Then Throw New NotSupportedException("Unbekanntes Koordinatensystem EPSG:" & EPSG)
            Return CType(New CoordinateSystemFactory().CreateFromWkt(wkt), CoordinateSystem)
        End Function

        ''' <summary>Converts a point (x = easting/longitude, y = northing/latitude) between two EPSG systems.</summary>
        Public Shared Function Transform(X As Double, Y As Double, FromEPSG As Integer, ToEPSG As Integer) As Double()
            If FromEPSG = ToEPSG Then Return {X, Y}
            Dim t As ICoordinateTransformation = New CoordinateTransformationFactory().CreateFromCoordinateSystems(GetCoordinateSystem(FromEPSG), GetCoordinateSystem(ToEPSG))
            Dim r As Double() = t.MathTransform.Transform(New Double() {X, Y})
            Return {r(0), r(1)}
        End Function

        ''' <summary>EPSG code of the system read last (0 = unknown).</summary>
        Public Property EPSG As Integer

        ''' <summary>WKT of the system read last ("" = none).</summary>
        Public Property WKT As String = ""

        ''' <summary>
        ''' Reads the ESRI .prj description belonging to a file (the file itself when it is a .prj, otherwise the
        ''' .prj of the same name) and sets EPSG from its authority code or, for ESRI names without one, from
        ''' the name of the system. A missing or unreadable file leaves EPSG 0.
        ''' </summary>
        Public Function FromESRIPRJFile(FileName As String) As Boolean
            EPSG = 0
            WKT = ""
            If String.IsNullOrEmpty(FileName) Then Return False
            Dim prj As String = If(IO.Path.GetExtension(FileName).ToLowerInvariant = ".prj", FileName, IO.Path.ChangeExtension(FileName, ".prj"))
            If Not IO.File.Exists(prj) Then Return False
            WKT = IO.File.ReadAllText(prj).Trim
            Try
                Dim cs As CoordinateSystem = CType(New CoordinateSystemFactory().CreateFromWkt(WKT), CoordinateSystem)
                If cs.AuthorityCode > 0 Then
                    EPSG = CInt(cs.AuthorityCode)
                    Return True
                End If
            Catch
            End Try
            EPSG = EPSGFromName(WKT)
            Return EPSG > 0
        End Function

        ''' <summary>EPSG code from the system name of an ESRI WKT (0 if not recognised).</summary>
        Private Shared Function EPSGFromName(Wkt As String) As Integer
            Dim n As String = Wkt.ToUpperInvariant.Replace(" ", "_")
            If n.StartsWith("PROJCS") Then
                If n.Contains("LAEA") OrElse n.Contains("LAMBERT_AZIMUTHAL") Then Return 3035
                If n.Contains("UTM_ZONE_32N") Then Return 25832
                If n.Contains("UTM_ZONE_33N") Then Return 25833
                If n.Contains("GAUSS") AndAlso n.Contains("ZONE_3") Then Return 31467
                If n.Contains("GAUSS") AndAlso n.Contains("ZONE_4") Then Return 31468
                If n.Contains("MERCATOR_AUXILIARY_SPHERE") OrElse n.Contains("PSEUDO") Then Return 3857
                Return 0
            End If
            If n.Contains("ETRS_1989") OrElse n.Contains("ETRS89") Then Return 4258
            If n.Contains("WGS_1984") OrElse n.Contains("WGS_84") OrElse n.Contains("WGS84") Then Return 4326
            Return 0
        End Function

    End Class

End Namespace
