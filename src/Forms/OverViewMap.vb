' Module control of the main window: overview map of find spots (layers of observations)
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.RessourcenFiles

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

''' <summary>
''' Layers are created on demand by LayerProperties and filled by Add_Beobachtungen, and the base
''' viewer draws them. The overrides snap points to grid cells (Zeichenlage) and place the user's
''' picture underneath (Hintergrund). A click on a point becomes ShowBeobachtung.
''' </summary>
Public Class OverViewMap
    Inherits MapViewer

    Public Event CloseWaitBar()
    Public Event MapRefreshed()
    Public Event ShowBeobachtung(GUID_Daten As String)
    Public Event ShowInMap(GUID_Daten As String)
    ''' <summary>
    ''' ShowWaitBar and CloseWaitBar are raised as a pair around loading in Add_Beobachtungen.
    ''' </summary>
    Public Event ShowWaitBar(Caption As String)

    ''' <summary>Symbol settings of one layer; with Icon_Verlauf the points are coloured by period (ZeitraumList years).</summary>
    Public Class clsLayerProperties
        Inherits clsMapLayerData
        Public Property Bezeichnung As String = ""
        Public Property Icon_Farbe As eFundpunkte = eFundpunkte.Rot_hell
        Public Property Icon_Groesse As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Icon_Verlauf As Boolean
        Public Property Diagramm_Farbe As eTortendiagrammColor
        Public Property Startjahre As String = ""
        ''' <summary>
        ''' The keys are the start years of the periods and are kept sorted; PointStyle reads only
        ''' the keys.
        ''' </summary>
        Public ReadOnly Property ZeitraumList As New SortedList(Of Integer, Integer)
        Public Property Zeitraum_0_Icon As eFundpunkte
        Public Property Zeitraum_1_Icon As eFundpunkte
        Public Property Zeitraum_2_Icon As eFundpunkte
        Public Property Zeitraum_3_Icon As eFundpunkte
        Public Property Zeitraum_4_Icon As eFundpunkte
        Public Property Zeitraum_0_Icon_Groesse As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Zeitraum_1_Icon_Groesse As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Zeitraum_2_Icon_Groesse As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Zeitraum_3_Icon_Groesse As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Zeitraum_4_Icon_Groesse As eFundpunkteSize = eFundpunkteSize.Auto

        Public Overrides ReadOnly Property Title As String
            Get
                Return If(Bezeichnung <> "", Bezeichnung, Key)
            End Get
        End Property

        ''' <summary>
        ''' The period index is the number of start years at or before Jahr, capped at 4. With keys
        ''' 1990, 2000 and 2010: 1985 gives 0, 2005 gives 2, and a missing year (0) gives 0. Without
        ''' Icon_Verlauf or without periods, the layer's single colour and size are used.
        ''' </summary>
        Public Overrides Function PointStyle(Jahr As Integer) As (Farbe As Color, Groesse As Integer)
            If Not Icon_Verlauf OrElse ZeitraumList.Count = 0 Then Return (ToColor(Icon_Farbe), ToPixel(Icon_Groesse))
            Dim n = Math.Min(4, Enumerable.Count(ZeitraumList.Keys, Function(j) Jahr >= j))
            Dim f = {Zeitraum_0_Icon, Zeitraum_1_Icon, Zeitraum_2_Icon, Zeitraum_3_Icon, Zeitraum_4_Icon}(n)
            Dim s = {Zeitraum_0_Icon_Groesse, Zeitraum_1_Icon_Groesse, Zeitraum_2_Icon_Groesse, Zeitraum_3_Icon_Groesse, Zeitraum_4_Icon_Groesse}(n)
            Return (ToColor(f), ToPixel(s))
        End Function
    End Class

    Public Property AllowUserMaps As Boolean
    Public Property AllowUserSelectBox As Boolean
    Public Property IsShowContextMenu As Boolean
    Public Property IsShowInfos As Boolean
    Public Property IsShowProgressBar As Boolean
    ''' <summary>
    ''' The limit is checked only when Add_Beobachtungen would create a new layer; LayerProperties
    ''' itself adds layers without limit.
    ''' </summary>
    Public Property MaxLayers As Integer = 20
    Public Property FileName As String = ""
    Public Property MapType As eMapType = eMapType.Karteneditor
    ''' <summary>
    ''' Zeichenlage reads this on every draw, so a change shows after the next repaint.
    ''' </summary>
    Public Property Genauigkeit As eToleranz_Fundpunktkarte = eToleranz_Fundpunktkarte.Kacheln
    Public Property RasterType As eRasterType

    Public Sub New(app As clsApplication)
        Application = app
    End Sub

    ''' <summary>The layer with this key (created when missing).</summary>
    Public ReadOnly Property LayerProperties(Key As String) As clsLayerProperties
        Get
            ' A layer under this key that is not a clsLayerProperties counts as missing here.
            Dim l = TryCast(GetLayer(Key), clsLayerProperties)
            If l Is Nothing Then
                l = New clsLayerProperties With {.Key = Key}
                ' New layers go to the end, so they are drawn on top. Nothing is repainted here.
                Layers.Add(l)
            End If
            Return l
        End Get
    End Property

    ''' <summary>Adds the find spots of the observations to a layer (False: more than MaxLayers layers or no data access).</summary>
    Public Function Add_Beobachtungen(Key As String, Daten As List(Of clsBeobachtungData), ByRef ID_Art As Integer) As Boolean
        ' An existing layer can always be extended. A new key is refused once MaxLayers layers
        ' exist, for example a 21st key with the default of 20, and then no wait bar is shown.
        If Not ExistLayer(Key) AndAlso Layers.Count >= MaxLayers Then Return False
        RaiseEvent ShowWaitBar("Fundpunkte werden geladen...")
        Try
            ' The layer is created before loading, so it exists even when LoadBeobachtungen
            ' returns False. Points are appended to those already in it, not replaced.
            Return LoadBeobachtungen(LayerProperties(Key), Daten, ID_Art)
        Finally
            ' Finally closes the wait bar even when loading throws.
            RaiseEvent CloseWaitBar()
        End Try
    End Function

    Public Sub Clear_Layer(Key As String)
        ' An unknown key leaves the list unchanged. No repaint happens until RefreshMap or another
        ' Invalidate.
        Layers.Remove(GetLayer(Key))
    End Sub

    ''' <summary>Redraws the map (True when done).</summary>
    Public Function RefreshMap(ZoomToExtent As Boolean) As Boolean
        ' Me is needed because the parameter hides the method of the same name.
        If ZoomToExtent Then Me.ZoomToExtent()
        Invalidate()
        RaiseEvent MapRefreshed()
        Return True
    End Function

    ''' <summary>Lets the user choose the colour, size and caption of a layer.</summary>
    Public Sub ShowLayerProperties(Key As String)
        ' An unknown key does nothing, so the dialog never creates a layer.
        If Not ExistLayer(Key) Then Return
        Dim l = LayerProperties(Key)
        Using f As New Form With {.Text = "Ebene " & l.Title, .Width = 320, .Height = 180, .StartPosition = FormStartPosition.CenterParent, .FormBorderStyle = FormBorderStyle.FixedDialog}
            Dim txt As New TextBox With {.Text = l.Title, .Left = 10, .Top = 10, .Width = 280}
            Dim cboF As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 10, .Top = 40, .Width = 135, .DataSource = [Enum].GetValues(GetType(eFundpunkte))}
            Dim cboS As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 155, .Top = 40, .Width = 135, .DataSource = [Enum].GetValues(GetType(eFundpunkteSize))}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 210, .Top = 80}
            f.Controls.AddRange({txt, cboF, cboS, ok})
            f.AcceptButton = ok
            ' The current colour and size are selected only once the form is shown, after the
            ' combo boxes have been bound to their enum lists.
            AddHandler f.Shown, Sub()
                                    cboF.SelectedItem = l.Icon_Farbe : cboS.SelectedItem = l.Icon_Groesse
                                End Sub
            If f.ShowDialog(Me) = DialogResult.OK Then
                ' Changes apply only on OK. Clearing the text leaves Bezeichnung empty, so Title
                ' falls back to the key.
                l.Bezeichnung = txt.Text : l.Icon_Farbe = CType(cboF.SelectedItem, eFundpunkte) : l.Icon_Groesse = CType(cboS.SelectedItem, eFundpunkteSize)
                RefreshMap(False)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' With a grid accuracy (Genauigkeit) a point is drawn in the middle of its cell of the TK25 grid: MTB 10' x 6',
    ''' quadrant and 1/4 half of that, then 1/16, 1/64 and 1/256 of the MTB; ZweiMeter draws it where it is.
    ''' </summary>
    Protected Overrides Function Zeichenlage(p As clsMapLayerData.clsPoint) As (X As Double, Y As Double)
        ' Teiler splits one sheet cell into finer cells. x has 6 × Teiler cells per degree (10'
        ' wide) and y has 10 × Teiler (6' high). With Teiler 1, X = 13.74 gives floor(82.44) = 82
        ' and (82 + 0.5) / 6 = 13.75; Y = 51.03 gives 51.05.
        Dim Teiler As Integer
        Select Case Genauigkeit
            Case eToleranz_Fundpunktkarte.Kacheln : Teiler = 1
            Case eToleranz_Fundpunktkarte.Kacheln_I, eToleranz_Fundpunktkarte.EinKilometer : Teiler = 2
            Case eToleranz_Fundpunktkarte.FuenfhundertMeter : Teiler = 4
            Case eToleranz_Fundpunktkarte.HundertMeter : Teiler = 8
            Case eToleranz_Fundpunktkarte.FuenfzigMeter : Teiler = 16
            Case Else : Return (p.X, p.Y)
        End Select
        Dim nx = 6 * Teiler, ny = 10 * Teiler ' cells per degree
        Return ((Math.Floor(p.X * nx) + 0.5) / nx, (Math.Floor(p.Y * ny) + 0.5) / ny)
    End Function

    ''' <summary>
    ''' _Bild is cached per path in _BildDatei, because Hintergrund runs several times per paint
    ''' (Extent, DrawMap, MapLayers) and the file should be read only when the path changes.
    ''' </summary>
    Private _Bild As Image, _BildDatei As String = "", _BildLage As RectangleF

    ''' <summary>
    ''' The user's map picture (Application.Map.OverviewMap_ImageFile), placed by its world file (.pgw/.jgw/.tfw/... or .wld:
    ''' pixel size and centre of the upper left pixel) in the system of its .prj (none: WGS84); without a world file it is not shown.
    ''' </summary>
    Protected Overrides Function Hintergrund() As (Bild As Image, Lage As RectangleF)?
        Dim Datei = If(Application?.Map.OverviewMap_ImageFile, "")
        ' On a new path the old picture is disposed first. If the new one has no world file, the
        ' map has no background.
        If Datei <> _BildDatei Then
            _BildDatei = Datei
            _Bild?.Dispose() : _Bild = Nothing
            Dim ext = IO.Path.GetExtension(Datei)
            ' Candidates are tried in this order. For "karte.png" they are "karte.pgw" (first two
            ' characters of the extension, its last letter, then w), "karte.pngw" and "karte.wld".
            ' An extension shorter than 3 characters, dot included, gives no candidates.
            Dim wld = If(ext.Length < 3, {}, {IO.Path.ChangeExtension(Datei, ext.Substring(0, 2) & ext.Substring(ext.Length - 1) & "w"), Datei & "w", IO.Path.ChangeExtension(Datei, ".wld")}).FirstOrDefault(Function(f) IO.File.Exists(f))
            If wld IsNot Nothing AndAlso IO.File.Exists(Datei) Then
                ' Blank lines are skipped and numbers are parsed with invariant culture. As in any
                ' world file, v(0) and v(3) are the pixel width and height (the height is usually
                ' negative), v(4) and v(5) are the centre of the upper-left pixel, and the
                ' rotation terms are not used.
                Dim v = IO.File.ReadAllLines(wld).Where(Function(z) z.Trim <> "").Select(Function(z) Double.Parse(z.Trim, Globalization.CultureInfo.InvariantCulture)).ToArray
                _Bild = Image.FromFile(Datei)
                Dim cs As New NORNERIO.Standard.GIS.clsCoordinateSystems
                ' Without a readable .prj, the coordinates are taken as EPSG 4326.
                Dim epsg = If(cs.FromESRIPRJFile(Datei), cs.EPSG, 4326)
                ' Half a pixel is taken off to get from the pixel centre to the picture's outer
                ' corner. For example, a pixel width of 10 and a centre x of 500005 give a left
                ' edge of 500000.
                Dim links = v(4) - v(0) / 2, oben = v(5) - v(3) / 2
                Dim a = NORNERIO.Standard.GIS.clsCoordinateSystems.Transform(links, oben, epsg, 4326)
                ' The opposite corner lies a whole picture away; with a negative pixel height it
                ' lies below the first corner.
                Dim b = NORNERIO.Standard.GIS.clsCoordinateSystems.Transform(links + v(0) * _Bild.Width, oben + v(3) * _Bild.Height, epsg, 4326)
                ' Min and max sort the transformed corners, so the rectangle always has a positive
                ' size and Top is the smaller latitude.
                _BildLage = RectangleF.FromLTRB(CSng(Math.Min(a(0), b(0))), CSng(Math.Min(a(1), b(1))), CSng(Math.Max(a(0), b(0))), CSng(Math.Max(a(1), b(1))))
            End If
        End If
        If _Bild Is Nothing Then Return Nothing
        Return (_Bild, _BildLage)
    End Function

    Public Sub SaveMap()
        ' The export uses the fixed 1600 x 1200 size from SaveImageDialog.
        SaveImageDialog()
    End Sub

    ''' <summary>
    ''' The base class's own event is forwarded with the point's key, the value LoadBeobachtungen
    ''' stores per point.
    ''' </summary>
    Private Sub Me_PointClicked(Key As String) Handles Me.PointClicked
        RaiseEvent ShowBeobachtung(Key)
    End Sub

End Class

End Namespace
