' Stand-in for the maker's general library: web-tile map services (NORNERIO.Standard.WebTile.Provider, NORNERIO.Standard.GIS.clsWebTileDienste).
' The services are data only (name, group, URL template); no tiles are fetched here.
Imports NORNERIO.Standard.WebTile.Provider

Namespace NORNERIO.Standard.WebTile.Provider

    ''' <summary>One tile service: id, name, group, URL template ({z}/{x}/{y} for tiles; WMS base URL and layers for WMS).</summary>
    Public Class WebTileProvider
        Public Sub New(Kennung As String, Name As String, Gruppe As String, UrlTemplate As String,
                       Optional IstWms As Boolean = False, Optional WmsLayer As String = "", Optional Copyright As String = "",
                       Optional MaxZoom As Integer = 19)
            Me.Kennung = Kennung
            Me.Name = Name
            Me.Gruppe = Gruppe
            Me.UrlTemplate = UrlTemplate
            Me.IstWms = IstWms
            Me.WmsLayer = WmsLayer
            Me.Copyright = Copyright
            Me.MaxZoom = MaxZoom
        End Sub

        Public ReadOnly Property Kennung As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Gruppe As String
        Public ReadOnly Property UrlTemplate As String
        Public ReadOnly Property IstWms As Boolean
        Public ReadOnly Property WmsLayer As String
        Public ReadOnly Property Copyright As String
        Public ReadOnly Property MaxZoom As Integer

        ''' <summary>The URL of one tile (tile services only).</summary>
        Public Function TileUrl(Zoom As Integer, X As Integer, Y As Integer) As String
            Return UrlTemplate.Replace("{z}", Zoom.ToString).Replace("{x}", X.ToString).Replace("{y}", Y.ToString)
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

End Namespace

Namespace NORNERIO.Standard.GIS

    ''' <summary>The list of web map services (tile and WMS services), grouped for the map-type menu.</summary>
    Public Class clsWebTileDienste

        Private Const cWmsPraefix As String = "WMS"

        Private ReadOnly _Dienste As New List(Of WebTileProvider)

        ''' <summary>The standard list of services.</summary>
        Public Sub New()
            _Dienste.Add(New WebTileProvider("OSM", "OpenStreetMap", "OpenStreetMap", "https://tile.openstreetmap.org/{z}/{x}/{y}.png", Copyright:="© OpenStreetMap-Mitwirkende"))
            _Dienste.Add(New WebTileProvider("OSM_DE", "OpenStreetMap Deutschland", "OpenStreetMap", "https://tile.openstreetmap.de/{z}/{x}/{y}.png", Copyright:="© OpenStreetMap-Mitwirkende"))
            _Dienste.Add(New WebTileProvider("OpenTopoMap", "OpenTopoMap", "OpenStreetMap", "https://tile.opentopomap.org/{z}/{x}/{y}.png", Copyright:="© OpenStreetMap-Mitwirkende, SRTM | © OpenTopoMap (CC-BY-SA)", MaxZoom:=17))
            _Dienste.Add(New WebTileProvider("BasemapDE", "basemap.de Web Raster Farbe", "basemap.de", "https://sgx.geodatenzentrum.de/wmts_basemapde/tile/1.0.0/de_basemapde_web_raster_farbe/default/GLOBAL_WEBMERCATOR/{z}/{y}/{x}.png", Copyright:="© GeoBasis-DE / BKG"))
            _Dienste.Add(New WebTileProvider("BasemapDE_Grau", "basemap.de Web Raster Grau", "basemap.de", "https://sgx.geodatenzentrum.de/wmts_basemapde/tile/1.0.0/de_basemapde_web_raster_grau/default/GLOBAL_WEBMERCATOR/{z}/{y}/{x}.png", Copyright:="© GeoBasis-DE / BKG"))
            _Dienste.Add(New WebTileProvider("WMS_Sentinel2_BKG", "Sentinel-2 Europa (BKG)", "WMS Bund", "https://sgx.geodatenzentrum.de/wms_sen2europe", True, "rgb", "© GeoBasis-DE / BKG"))
            _Dienste.Add(New WebTileProvider("WMS_TK_BKG", "Topographische Karte (BKG)", "WMS Bund", "https://sgx.geodatenzentrum.de/wms_topplus_open", True, "web", "© GeoBasis-DE / BKG"))
        End Sub

        ''' <summary>True for groups of WMS services (their names start with "WMS").</summary>
        Public Shared Function IstWmsGruppe(Gruppe As String) As Boolean
            Return If(Gruppe, "").Trim.StartsWith(cWmsPraefix, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Ausgeschlossen(p As WebTileProvider, Exclude As List(Of String)) As Boolean
            If Exclude Is Nothing Then Return False
            Return Exclude.Any(Function(x) String.Equals(x, p.Kennung, StringComparison.OrdinalIgnoreCase) OrElse
                                           String.Equals(x, p.Name, StringComparison.OrdinalIgnoreCase) OrElse
                                           String.Equals(x, p.Gruppe, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Group names in display order (tile groups first, then WMS groups, each in order of first appearance), without groups left empty by Exclude.</summary>
        Public Function GruppenInAnzeigeReihenfolge(Exclude As List(Of String)) As IEnumerable(Of String)
            Dim gruppen = _Dienste.Where(Function(p) Not Ausgeschlossen(p, Exclude)).Select(Function(p) p.Gruppe).Distinct(StringComparer.OrdinalIgnoreCase).ToList
            Return gruppen.Where(Function(g) Not IstWmsGruppe(g)).Concat(gruppen.Where(Function(g) IstWmsGruppe(g))).ToList
        End Function

        ''' <summary>The services of a group as (name, service), sorted by name, without the excluded ones.</summary>
        Public Function DiensteSortiert(Gruppe As String, Exclude As List(Of String)) As IEnumerable(Of KeyValuePair(Of String, WebTileProvider))
            Return _Dienste.Where(Function(p) String.Equals(p.Gruppe, Gruppe, StringComparison.OrdinalIgnoreCase) AndAlso Not Ausgeschlossen(p, Exclude)).
                            OrderBy(Function(p) p.Name, StringComparer.CurrentCultureIgnoreCase).
                            Select(Function(p) New KeyValuePair(Of String, WebTileProvider)(p.Name, p)).ToList
        End Function

    End Class

End Namespace
