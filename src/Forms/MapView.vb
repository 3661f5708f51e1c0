' Module control of the main window: web map view (observations, places and geometries over a tile provider)
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.WebTile.Provider

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

Public Class MapView
    Inherits MapViewer

    Public Event CloseProgress()
    Public Event EditOrt(GUID_Ort As String)
    Public Event EndWait()
    Public Event MapRefreshed()
    Public Event ProgressStep()
    Public Event RefreshButtons()
    Public Event ShowBeobachtung(GUID_Daten As String)
    Public Event ShowFFHData(ID_Art As Integer, ID_LRT As Integer, GUID_Ort As String, Jahr As Integer)
    Public Event ShowInMap(GUID_Daten As String)
    Public Event StartProgress(nMin As Single, nMax As Single, sArbeitsgang As String, IsCancelEnabled As Boolean)
    Public Event StartWait(sArbeitsgang As String)

    ''' <summary>Symbol settings of one overlay.</summary>
    Public Class clsLayerProperties
        Inherits clsMapLayerData
        ''' <summary>
        ''' When Caption is empty, Title falls back to Key.
        ''' </summary>
        Public Property Caption As String = ""
        Public Property IconFundpunkt As eFundpunkte = eFundpunkte.Rot_hell
        ''' <summary>Point size as the navigation bar chooses it (eFundpunkteSize: 1 = 10 pixels).</summary>
        Public Property IconSize As Integer = 1
        Public Property IconVerlauf As Boolean
        ''' <summary>Colour of the points; Color.Empty = the colour of IconFundpunkt.</summary>
        Public Property Farbe As Color
        ''' <summary>True for observation layers, False for places and geometries.</summary>
        Public Property IstDaten As Boolean
        Public Overrides ReadOnly Property Title As String
            Get
                Return If(Caption <> "", Caption, Key)
            End Get
        End Property
        Public Overrides Function PointStyle(Jahr As Integer) As (Farbe As Color, Groesse As Integer)
            ' An explicit Farbe takes precedence; when Farbe is Color.Empty, the colour comes from
            ' IconFundpunkt. The size is IconSize converted through eFundpunkteSize to pixels.
            Return (If(Farbe.IsEmpty, ToColor(IconFundpunkt), Farbe), ToPixel(CType(IconSize, eFundpunkteSize)))
        End Function
    End Class

    Public Property ToolBarVisible As Boolean
    Private _PunktMenu As ContextMenuStrip
    Public Property CancelImport As Boolean
    Public Property IdentifyLayerKey As String = ""
    Public Property IsSearchPlacesVisible As Boolean
    Public Property IsShowKachelgrenzen As Boolean
    ''' <summary>
    ''' This is set only through SetMapProvider, which writes the backing field _MapProvider.
    ''' </summary>
    Public ReadOnly Property MapProvider As WebTileProvider

    Public ReadOnly Property RasterFeaturesName As String
        Get
            Return "TK25"
        End Get
    End Property

    ''' <summary>
    ''' Reading this for an unknown key creates an empty clsLayerProperties and adds it to Layers.
    ''' Code that must not create a layer checks ExistLayer first, as IstDatenlayer and
    ''' IsLabelFeatures do.
    ''' </summary>
    Public ReadOnly Property LayerProperties(Key As String) As clsLayerProperties
        Get
            ' TryCast gives Nothing when the layer under this key is not a clsLayerProperties, and
            ' a new one is then added.
            Dim l = TryCast(GetLayer(Key), clsLayerProperties)
            If l Is Nothing Then
                l = New clsLayerProperties With {.Key = Key}
                Layers.Add(l)
            End If
            Return l
        End Get
    End Property

    Public Function IstDatenlayer(Key As String) As Boolean
        ' AndAlso calls LayerProperties only for an existing layer, so asking about an unknown key
        ' never creates one.
        Return ExistLayer(Key) AndAlso LayerProperties(Key).IstDaten
    End Function

    Public Property IsLabelFeatures(Key As String) As Boolean
        Get
            Return ExistLayer(Key) AndAlso LayerProperties(Key).IsLabelFeatures
        End Get
        Set(value As Boolean)
            ' Both statements after Then, joined by the colon, run only when the layer exists.
            If ExistLayer(Key) Then LayerProperties(Key).IsLabelFeatures = value : Invalidate()
        End Set
    End Property

    Public Property IsShowCenterPoints(Key As String) As Boolean
        Get
            Return ExistLayer(Key) AndAlso LayerProperties(Key).IsShowCenterPoints
        End Get
        Set(value As Boolean)
            If ExistLayer(Key) Then LayerProperties(Key).IsShowCenterPoints = value : Invalidate()
        End Set
    End Property

    Public Sub ShowLabelProperties(Key As String)
        If Not ExistLayer(Key) Then Return
        Dim s = InputBox("Schriftgröße der Beschriftung:", LayerProperties(Key).Title, LayerProperties(Key).LabelFontSize.ToString)
        Dim f As Single
        ' The input must parse as a Single in the current culture and be greater than 2. A
        ' cancelled InputBox returns an empty string, which fails TryParse, so nothing changes. A
        ' valid size also switches labels on.
        If Single.TryParse(s, f) AndAlso f > 2 Then LayerProperties(Key).LabelFontSize = f : LayerProperties(Key).IsLabelFeatures = True : Invalidate()
    End Sub

    Public Sub ShowKoordinate()
        IsShowKoordinate = Not IsShowKoordinate
    End Sub

    Public Sub ZoomToData()
        ZoomToExtent()
    End Sub

    Public Sub ZoomToFullExtent()
        ZoomToExtent()
    End Sub

    Public Sub SaveMapImage()
        SaveImageDialog()
    End Sub

    ''' <summary>Adds the points of a text file (columns X;Y in WGS84, optional third column as label) as a layer.</summary>
    Public Sub AddDataLayer()
        Using d As New OpenFileDialog With {.Filter = "Text/CSV (*.csv;*.txt)|*.csv;*.txt"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The layer key is the file name without extension, so loading the same file again
            ' appends its points to the existing layer.
            Dim l = LayerProperties(IO.Path.GetFileNameWithoutExtension(d.FileName))
            Dim inv = Globalization.CultureInfo.InvariantCulture
            For Each line In IO.File.ReadAllLines(d.FileName)
                ' vbTab(0) is the tab character, so columns may be separated by semicolons or
                ' tabs.
                Dim p = line.Split(";"c, vbTab(0))
                Dim x, y As Double
                ' Decimal commas become points before the invariant parse, so "7,5;51,2" gives 7.5
                ' and 51.2. Lines with fewer than two columns or non-numeric values, such as a
                ' header, are skipped.
                If p.Length >= 2 AndAlso Double.TryParse(p(0).Replace(","c, "."c), Globalization.NumberStyles.Float, inv, x) AndAlso Double.TryParse(p(1).Replace(","c, "."c), Globalization.NumberStyles.Float, inv, y) Then
                    l.Points.Add(New clsMapLayerData.clsPoint With {.X = x, .Y = y, .Key = "", .Label = If(p.Length > 2, p(2), "")})
                End If
            Next
        End Using
        ' After loading, the view zooms to the extent and raises MapRefreshed and RefreshButtons.
        RefreshMap(True)
    End Sub

    ''' <summary>Shows the map of this provider (the view draws the overlays; the tiles are not loaded).</summary>
    Public Sub SetMapProvider(Provider As WebTileProvider)
        ' The read-only MapProvider property is changed through its backing field.
        _MapProvider = Provider
        RefreshMap()
    End Sub

    Public Sub RefreshWMSServices()
        Invalidate()
    End Sub

    Public Sub RefreshWMTSProvider()
        Invalidate()
    End Sub

    ''' <summary>
    ''' ID_Art is passed on by reference, so whatever LoadBeobachtungen writes to it reaches the
    ''' caller.
    ''' </summary>
    Public Function Add_Beobachtungen(Key As String, Daten As List(Of clsBeobachtungData), ByRef ID_Art As Integer) As Boolean
        RaiseEvent StartWait("Fundpunkte werden geladen...")
        Try
            Dim l = LayerProperties(Key)
            ' The layer is marked as data before loading, so Me_PointClicked treats its points as
            ' observations.
            l.IstDaten = True
            Return LoadBeobachtungen(l, Daten, ID_Art)
        Finally
            ' EndWait is raised in Finally, so it pairs with StartWait even when loading throws.
            RaiseEvent EndWait()
        End Try
    End Function

    ''' <summary>Adds the places of a list of _App.NetObjects.ListOfItems as a layer (Farbe/Symbol: colour and symbol of the points).</summary>
    Public Sub Add_Orte(ItemsKey As String, Caption As String, Optional Farbe As Color = Nothing, Optional Symbol As eFundpunkte = eFundpunkte.Gruen)
        If Application Is Nothing Then Return
        ' If(Caption, ItemsKey) uses ItemsKey only when Caption is Nothing; an empty Caption is
        ' kept as the layer key.
        Add_GeographicItems(Application.NetObjects.ListOfItems.GetItems(ItemsKey), If(Caption, ItemsKey))
        ' Symbol is set after Add_GeographicItems, because that method sets IconFundpunkt to
        ' Gruen. The default Farbe is Color.Empty, so PointStyle then uses the symbol's colour.
        LayerProperties(If(Caption, ItemsKey)).IconFundpunkt = Symbol
        LayerProperties(If(Caption, ItemsKey)).Farbe = Farbe
    End Sub

    ''' <summary>Adds places of tblGeometrie (GUID_Ort) as a layer.</summary>
    Public Sub Add_GeographicItems(IDs As List(Of String), Optional Caption As String = "Orte")
        If Application Is Nothing OrElse IDs Is Nothing Then Return
        Dim l = LayerProperties(Caption)
        l.Caption = Caption : l.IconFundpunkt = eFundpunkte.Gruen
        ' Blank IDs are skipped, and the others are trimmed before the query and for the point
        ' Key.
        For Each g In IDs.Where(Function(x) x.Trim <> "")
            ' Places whose two coordinates are both zero are excluded by the query, and only the
            ' first matching row is used.
            Dim dt = GetTable(Application, "SELECT xWGS84, yWGS84, Ortsbezeichnung FROM tblGeometrie WHERE GUID_Ort = @p0 AND (xWGS84 <> 0 OR yWGS84 <> 0)", g.Trim)
            ' The point Key is the GUID_Ort, which Me_PointClicked uses to find the layer and to
            ' raise EditOrt.
            If dt.Rows.Count > 0 Then l.Points.Add(New clsMapLayerData.clsPoint With {.Key = g.Trim, .X = CDbl(dt.Rows(0)(0)), .Y = CDbl(dt.Rows(0)(1)), .Label = dt.Rows(0)(2).ToString})
        Next
    End Sub

    ''' <summary>Adds a geometry (NetTopologySuite, in the EPSG system given, drawn in WGS84) to an overlay as lines through its coordinates.</summary>
    Public Sub Add_Geometry(Key As String, Geometry As Object, EPSG As Integer, Attributes As Object, Label As String)
        ' Objects that are not NetTopologySuite geometries add nothing.
        Dim geo = TryCast(Geometry, NetTopologySuite.Geometries.Geometry)
        If geo Is Nothing Then Return
        Dim l = LayerProperties(Key)
        ' Each coordinate is transformed from the given EPSG system to 4326. Index 0 of the result
        ' is X and index 1 is Y.
        Dim wgs = Function(c As NetTopologySuite.Geometries.Coordinate) NORNERIO.Standard.GIS.clsCoordinateSystems.Transform(c.X, c.Y, EPSG, 4326)
        ' Each part of a multi-geometry is handled separately. A MultiLineString, for example,
        ' gives one line per part.
        For i = 0 To geo.NumGeometries - 1
            Dim w = geo.GetGeometryN(i).Coordinates.Select(wgs).ToList
            ' a point (a place without shape) is drawn as a point, not as a one-point line
            If TypeOf geo.GetGeometryN(i) Is NetTopologySuite.Geometries.Point Then l.Points.Add(New clsMapLayerData.clsPoint With {.Key = "", .Label = Label, .X = w(0)(0), .Y = w(0)(1)}) : Continue For
            ' The coordinates are stored as single-precision PointF.
            l.Lines.Add(w.Select(Function(c) New PointF(CSng(c(0)), CSng(c(1)))).ToArray)
        Next
    End Sub

    Public Sub ClearOverlay(Key As String)
        Layers.Remove(GetLayer(Key))
        Invalidate()
    End Sub

    Public Sub ClearOverlays()
        Layers.Clear()
        Invalidate()
    End Sub

    Public Sub RefreshMap(Optional ZoomToExtent As Boolean = False, Optional RefreshLayers As Boolean = False, Optional Silent As Boolean = False)
        If ZoomToExtent Then Me.ZoomToExtent()
        Invalidate()
        ' Silent suppresses only MapRefreshed; RefreshButtons is always raised.
        If Not Silent Then RaiseEvent MapRefreshed()
        RaiseEvent RefreshButtons()
    End Sub

    ''' <summary>
    ''' ZoomToGeometries, ZoomToLayer and ZoomToProviderExtent all delegate to ZoomToExtent of the
    ''' base viewer.
    ''' </summary>
    Public Sub ZoomToGeometries()
        ZoomToExtent()
    End Sub

    Public Sub ZoomToLayer(Key As String)
        ZoomToExtent()
    End Sub

    Public Sub ZoomToProviderExtent()
        ZoomToExtent()
    End Sub

    Public Sub ShowLayerProperties(Key As String)
        If Not ExistLayer(Key) Then Return
        Dim l = LayerProperties(Key)
        Dim s = InputBox("Beschriftung der Ebene:", "Ebene", l.Title)
        ' A cancelled InputBox returns an empty string, so the caption is kept. An empty caption
        ' cannot be set here.
        If s <> "" Then l.Caption = s : RefreshMap()
    End Sub

    ''' <summary>Shows the points of a layer in a table.</summary>
    Public Sub ShowTable(Key As String)
        If Not ExistLayer(Key) Then Return
        Dim dt As New DataTable
        dt.Columns.Add("Schlüssel") : dt.Columns.Add("X (WGS84)", GetType(Double)) : dt.Columns.Add("Y (WGS84)", GetType(Double)) : dt.Columns.Add("Jahr", GetType(Integer))
        For Each p In LayerProperties(Key).Points
            dt.Rows.Add(p.Key, p.X, p.Y, p.Jahr)
        Next
        ' The table is shown modally over the map and disposed when it is closed.
        Using f As New Form With {.Text = LayerProperties(Key).Title, .Width = 500, .Height = 400, .StartPosition = FormStartPosition.CenterParent}
            f.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .DataSource = dt, .ReadOnly = True})
            f.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Saves the layers (points with style) to an XML project file.</summary>
    Public Sub SaveProject()
        Using d As New SaveFileDialog With {.Filter = "Kartenprojekt (*.xml)|*.xml"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The layers are flattened to one row per point, carrying the layer's key, caption and
            ' style. A layer without points writes no row.
            Dim dt As New DataTable("Punkte")
            For Each c In {"Ebene", "Beschriftung", "Schluessel", "Label"}
                dt.Columns.Add(c)
            Next
            For Each c In {"X", "Y"}
                dt.Columns.Add(c, GetType(Double))
            Next
            dt.Columns.Add("Jahr", GetType(Integer)) : dt.Columns.Add("Farbe", GetType(Integer)) : dt.Columns.Add("Groesse", GetType(Integer))
            For Each l In Layers.OfType(Of clsLayerProperties)
                For Each p In l.Points
                    ' The Farbe column holds IconFundpunkt as an integer; the Farbe colour
                    ' property is not written.
                    dt.Rows.Add(l.Key, l.Caption, p.Key, p.Label, p.X, p.Y, p.Jahr, CInt(l.IconFundpunkt), l.IconSize)
                Next
            Next
            ' WriteSchema stores the column types, so ReadXml in OpenProject gets typed Double and
            ' Integer columns back.
            dt.WriteXml(d.FileName, XmlWriteMode.WriteSchema)
        End Using
    End Sub

    ''' <summary>Adds the layers of an XML project file written by SaveProject.</summary>
    Public Sub OpenProject()
        Using d As New OpenFileDialog With {.Filter = "Kartenprojekt (*.xml)|*.xml"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim dt As New DataTable
            ' The layers are added to the ones already shown, and nothing is cleared first.
            dt.ReadXml(d.FileName)
            For Each r As DataRow In dt.Rows
                Dim l = LayerProperties(CStr(r("Ebene")))
                ' The layer settings are written again for every row of the layer, so the values
                ' of its last row remain. The Farbe column goes back into IconFundpunkt, matching
                ' SaveProject.
                l.Caption = CStr(r("Beschriftung")) : l.IconFundpunkt = CType(CInt(r("Farbe")), eFundpunkte) : l.IconSize = CInt(r("Groesse"))
                l.Points.Add(New clsMapLayerData.clsPoint With {.Key = r("Schluessel").ToString, .Label = r("Label").ToString, .X = CDbl(r("X")), .Y = CDbl(r("Y")), .Jahr = CInt(r("Jahr"))})
            Next
        End Using
        RefreshMap(True)
    End Sub

    ''' <summary>A click on a place edits it, on an observation shows it; the right button on a place offers editing and its FFH data.</summary>
    Private Sub Me_PointClicked(Key As String) Handles Me.PointClicked
        ' The first layer holding a point with this key is used. An empty key matches the first
        ' layer that has points without a key.
        Dim l = Layers.FirstOrDefault(Function(x) x.Points.Any(Function(p) p.Key = Key))
        ' A point counts as a place only in a clsLayerProperties layer not marked as data.
        Dim IstOrt = TypeOf l Is clsLayerProperties AndAlso Not CType(l, clsLayerProperties).IstDaten
        ' A non-right click on a place raises EditOrt. Any click on an observation or on a point
        ' of another layer type raises ShowBeobachtung. Only a right click on a place with a key
        ' opens the menu.
        If Not IstOrt OrElse ClickButton <> MouseButtons.Right OrElse Key = "" Then
            If IstOrt Then RaiseEvent EditOrt(Key) Else RaiseEvent ShowBeobachtung(Key)
            Return
        End If
        ' the newest FFH rating of the place
        Dim dt = If(Application Is Nothing, New DataTable, GetTable(Application, "SELECT ID_Art, ID_LRT, Jahr FROM tblFFHBewertungen WHERE GUID_Ort = @p0 ORDER BY Jahr DESC", Key))
        ' The previous menu is disposed, so only one point menu exists at a time.
        _PunktMenu?.Dispose()
        Dim m As New ContextMenuStrip
        _PunktMenu = m
        m.Items.Add("Ort bearbeiten", Nothing, Sub() RaiseEvent EditOrt(Key))
        ' The item is enabled only when a rating exists, so the lambda's access to row 0 can only
        ' run when there is a row.
        m.Items.Add("FFH-Daten anzeigen", Nothing, Sub() RaiseEvent ShowFFHData(CInt(dt.Rows(0)(0)), CInt(dt.Rows(0)(1)), Key, CInt(dt.Rows(0)(2)))).Enabled = dt.Rows.Count > 0
        ' Cursor.Position is in screen coordinates and is converted, because Show with a control
        ' expects client coordinates.
        m.Show(Me, PointToClient(Cursor.Position))
    End Sub

End Class

End Namespace
