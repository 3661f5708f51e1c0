' A user control that lets the user filter an observation list and send observations to a map
' module with a chosen layer name, point colour and point size. Setting Application runs
' InitControl, which builds the four popup menus, loads the saved colour and size, and lays out
' the buttons. Choosing a target module writes it to the registry, and ZielModul reads it back on
' every access. Choosing a data-source entry raises ShowInMap with the current settings, and the
' two list buttons raise ListeSetFilter. Colour and size choices are saved as soon as they are
' picked.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.Standard
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.Utils.Menu

Public Class NavBarListe

    ''' <summary>
    ''' Registry section shared by all three settings of this control: Zielmodul, Fundpunktfarbe and
    ''' Fundpunktgroesse.
    ''' </summary>
    Const cRegistryName = "UserControls.NavBarListe"

    ''' <summary>
    ''' Stays Nothing until Application is set, and most members exit early while it is Nothing.
    ''' </summary>
    Private _App As clsApplication
    Public Event ListeSetFilter(nFilter As clsEnums.eMenuConstants)
    ''' <summary>
    ''' Raised only from Menu_ItemClicked, where GisColor is always Color.Red.
    ''' </summary>
    Public Event ShowInMap(ExportModus As clsEnums.eDataSourceMode, ZielModul As eModule, LayerName As String, Color As eFundpunkte, GisColor As Color, nSize As Integer)

    ''' <summary>
    ''' The four menus are created in InitControl and stay Nothing before Application is set.
    ''' </summary>
    Private _mnuZielModul As DXPopupMenu
    Private _mnuShowInMap As DXPopupMenu
    Private _mnuColor As DXPopupMenu
    Private _mnuSize As DXPopupMenu

    Private _selectedColor As eFundpunkte = eFundpunkte.Blau_dunkel
    ''' <summary>
    ''' SizeCaption treats this as a selection value from 0 to 10 rather than a pixel count, so the
    ''' default 1 is shown as "10 Pixel".
    ''' </summary>
    Private _selectedSize As Integer = 1

    ''' <summary>
    ''' Menu_ItemClicked tells the target-module and data-source menus apart only by these tags, so
    ''' all five must stay distinct.
    ''' </summary>
    Private Const cMenu_Zielmodul_Karte = 100001
    Private Const cMenu_Zielmodul_WebTileKarte = 100003
    Private Const cMenu_Zielmodul_Kartenexport = 100004

    Private Const cMenu_ExportModus_Filter = 100006
    Private Const cMenu_ExportModus_Selected = 100007

    Public Property Application As clsApplication
        Get
            Return _App
        End Get
        Set(value As clsApplication)
            ' A Nothing assignment keeps the current application, while each non-Nothing
            ' assignment rebuilds every menu.
            If value Is Nothing Then Exit Property
            _App = value
            InitControl()
        End Set
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()


        ' Captions are set here after InitializeComponent, so they override any designer text.
        Layoutcontrolgroup1.Text = "Liste filtern"
        Layoutcontrolgroup2.Text = "Beobachtungen anzeigen"

        cmdZuletztErfasste.Text = "Zuletzt erfasste Beobachtungen"
        cmdZuletztImportierte.Text = "Zuletzt importierte Beobachtungen"

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        AddHandler cmdZuletztErfasste.Click, AddressOf ZuletztErfasste_Clicked
        AddHandler cmdZuletztImportierte.Click, AddressOf ZuletztImportierte_Clicked

    End Sub

    Private Sub InitControl()
        If _App Is Nothing Then Exit Sub

        ' The combo box offers only this one entry; LayerName falls back to the same text when the
        ' value is blank.
        With cboLayerName.Properties.Items
            .Clear()
            .Add("Beobachtungen")
        End With
        cboLayerName.EditValue = "Beobachtungen"

        ' Menüs aufbauen
        Build_ZielModulMenu()
        Build_ShowInMapMenu()
        Build_ColorMenu()
        Build_SizeMenu()
        cmdZielModul.DropDownControl = _mnuZielModul
        cmdShowInMap.DropDownControl = _mnuShowInMap
        cmdColor.DropDownControl = _mnuColor
        cmdSize.DropDownControl = _mnuSize
        cmdZielModul.ActAsDropDown = True
        cmdShowInMap.ActAsDropDown = True
        cmdColor.ActAsDropDown = True
        cmdSize.ActAsDropDown = True

        ' Falls back to Blau_dunkel when no colour has been saved yet.
        _selectedColor = CType(_App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "Fundpunktfarbe", eFundpunkte.Blau_dunkel), Int32)
        ' The size is stored as a string by Size_ItemClicked and parsed back with Val, so
        ' unparsable text becomes 0, which shows as "8 Pixel".
        _selectedSize = Val(_App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "Fundpunktgroesse", 1))

        UpdateColorButton()
        UpdateSizeButton()

        ' LayoutControlGroup2 is shown only when the numeric AppType is above 200, and it is
        ' inserted below LayoutControlGroup1.
        Dim bMobile As Boolean = CInt(_App.Version.AppType) > 200
        clsLayoutZeilen.ElementZeigen(LayoutControlGroup2, bMobile, LayoutControlGroup1, DevExpress.XtraLayout.Utils.InsertType.Bottom)
        ' Labels and row visibility depend on the target module just read from the registry.
        RefreshButtons()

    End Sub

#Region "Menübehandlung"

    Private Sub Build_ZielModulMenu()
        _mnuZielModul = New DXPopupMenu()
        ' All five target-module and data-source items share one handler and are told apart by
        ' their tags.
        _mnuZielModul.Items.Add(CreateMenuItem("Karte", cMenu_Zielmodul_Karte, AddressOf Menu_ItemClicked))
        _mnuZielModul.Items.Add(CreateMenuItem("WebTile-Karte", cMenu_Zielmodul_WebTileKarte, AddressOf Menu_ItemClicked))
        _mnuZielModul.Items.Add(CreateMenuItem("Kartenexport", cMenu_Zielmodul_Kartenexport, AddressOf Menu_ItemClicked))
    End Sub

    Private Sub Build_ShowInMapMenu()
        _mnuShowInMap = New DXPopupMenu()
        _mnuShowInMap.Items.Add(CreateMenuItem("Ausgewählte Beobachtungen", cMenu_ExportModus_Selected, AddressOf Menu_ItemClicked))
        _mnuShowInMap.Items.Add(CreateMenuItem("Aktueller Filter", cMenu_ExportModus_Filter, AddressOf Menu_ItemClicked))
    End Sub

    Private Sub Build_ColorMenu()
        _mnuColor = New DXPopupMenu()
        ' The order of these calls sets the menu order; each item's tag holds the colour as an
        ' integer.
        AddColorItem(eFundpunkte.Blau_hell, "Blau (hell)")
        AddColorItem(eFundpunkte.Blau_dunkel, "Blau (dunkel)")
        AddColorItem(eFundpunkte.Saxony_green, "Sachsen-Grün")
        AddColorItem(eFundpunkte.Gruen, "Grün")
        AddColorItem(eFundpunkte.Orange, "Orange")
        AddColorItem(eFundpunkte.Rot_hell, "Rot (hell)")
        AddColorItem(eFundpunkte.Rot_dunkel, "Rot (dunkel)")
        AddColorItem(eFundpunkte.Violett, "Violett")
        AddColorItem(eFundpunkte.Grau_hell, "Grau (hell)")
        AddColorItem(eFundpunkte.Grau_dunkel, "Grau (dunkel)")
        AddColorItem(eFundpunkte.Schwarz, "Schwarz")
    End Sub

    Private Sub Build_SizeMenu()
        _mnuSize = New DXPopupMenu()
        AddSizeItem(eFundpunkteSize.pt08, "8 Pixel")
        AddSizeItem(eFundpunkteSize.pt10, "10 Pixel")
        AddSizeItem(eFundpunkteSize.pt12, "12 Pixel")
        AddSizeItem(eFundpunkteSize.pt14, "14 Pixel")
        AddSizeItem(eFundpunkteSize.pt16, "16 Pixel")
        AddSizeItem(eFundpunkteSize.pt18, "18 Pixel")
        AddSizeItem(eFundpunkteSize.pt20, "20 Pixel")
        AddSizeItem(eFundpunkteSize.pt24, "24 Pixel")
        AddSizeItem(eFundpunkteSize.pt28, "28 Pixel")
        AddSizeItem(eFundpunkteSize.pt32, "32 Pixel")
        AddSizeItem(eFundpunkteSize.pt36, "36 Pixel")
    End Sub

    Private Sub AddColorItem(color As eFundpunkte, caption As String)
        Dim item = New DXMenuItem(caption, AddressOf Color_ItemClicked)
        item.Tag = CType(color, Int32)
        ' The menu icon comes from the same resource lookup as the button image in
        ' UpdateColorButton, so the two always match.
        item.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(color)
        _mnuColor.Items.Add(item)
    End Sub

    Private Sub AddSizeItem(size As eFundpunkteSize, caption As String)
        Dim item = New DXMenuItem(caption, AddressOf Size_ItemClicked)
        item.Tag = CType(size, Int32)
        _mnuSize.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Used by the target-module and data-source menus, whose tags are the cMenu constants.
    ''' </summary>
    Private Function CreateMenuItem(caption As String, tag As Integer, handler As EventHandler) As DXMenuItem
        Dim item = New DXMenuItem(caption, handler)
        item.Tag = tag
        Return item
    End Function

    Private Sub UpdateColorButton()
        cmdColor.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(_selectedColor)
        cmdColor.Text = ColorCaption(_selectedColor)
    End Sub

    Private Sub UpdateSizeButton()
        cmdSize.Text = SizeCaption(_selectedSize)
    End Sub

    ''' <summary>
    ''' These captions repeat those in Build_ColorMenu and must be kept in step with them; any value
    ''' not listed shows "Farbe".
    ''' </summary>
    Private Function ColorCaption(color As eFundpunkte) As String
        Select Case color
            Case eFundpunkte.Blau_dunkel : Return "Blau (dunkel)"
            Case eFundpunkte.Blau_hell : Return "Blau (hell)"
            Case eFundpunkte.Grau_dunkel : Return "Grau (dunkel)"
            Case eFundpunkte.Grau_hell : Return "Grau (hell)"
            Case eFundpunkte.Gruen : Return "Grün"
            Case eFundpunkte.Orange : Return "Orange"
            Case eFundpunkte.Rot_dunkel : Return "Rot (dunkel)"
            Case eFundpunkte.Rot_hell : Return "Rot (hell)"
            Case eFundpunkte.Saxony_green : Return "Sachsen-Grün"
            Case eFundpunkte.Schwarz : Return "Schwarz"
            Case eFundpunkte.Violett : Return "Violett"
            Case Else : Return "Farbe"
        End Select
    End Function

    ''' <summary>
    ''' Maps the stored selection to its label, for example 3 gives "14 Pixel"; values outside 0 to
    ''' 10 give "Größe".
    ''' </summary>
    Private Function SizeCaption(size As Integer) As String
        Select Case size
            Case 0 : Return "8 Pixel"
            Case 1 : Return "10 Pixel"
            Case 2 : Return "12 Pixel"
            Case 3 : Return "14 Pixel"
            Case 4 : Return "16 Pixel"
            Case 5 : Return "18 Pixel"
            Case 6 : Return "20 Pixel"
            Case 7 : Return "24 Pixel"
            Case 8 : Return "28 Pixel"
            Case 9 : Return "32 Pixel"
            Case 10 : Return "36 Pixel"
            Case Else : Return "Größe"
        End Select
    End Function

    ''' <summary>
    ''' Not cached: every read queries the registry and applies the admin exclusions, so a saved
    ''' module that is excluded comes back as WebTileKarte.
    ''' </summary>
    Public Property ZielModul As eModule
        Get
            If _App Is Nothing Then Return eModule.WebTileKarte


            ' Karte is the default when nothing has been saved; any stored value other than Karte
            ' or Kartenexport reads as WebTileKarte.
            Select Case CType(_App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "Zielmodul", eModule.Karte), Int32)
                Case eModule.Kartenexport
                    If _App.Optionen.AdminSettings.ExcludeModul_Kartenexport Then Return eModule.WebTileKarte
                    Return eModule.Kartenexport
                Case eModule.Karte
                    If _App.Optionen.AdminSettings.ExcludeModul_Karte Then Return eModule.WebTileKarte
                    Return eModule.Karte
                Case Else : Return eModule.WebTileKarte
            End Select
        End Get
        Set(value As eModule)
            If _App Is Nothing Then Exit Property
            ' The raw choice is saved without checking the exclusions; they are applied only when
            ' the value is read back.
            _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "Zielmodul", CInt(value))
            RefreshButtons()
        End Set
    End Property

    Private ReadOnly Property LayerName As String
        Get
            ' Nothing, empty or whitespace-only input yields the default layer name
            ' "Beobachtungen".
            Dim sLayerName As String = clsGlobalFunctions.NZ(cboLayerName.EditValue, "")
            If sLayerName.Trim = "" Then Return "Beobachtungen"
            Return sLayerName
        End Get
    End Property

    Private ReadOnly Property PointSize As Integer
        Get
            ' Only the WebTile map uses the chosen selection value; Karte and Kartenexport always
            ' get 10.
            Select Case ZielModul
                Case eModule.WebTileKarte : Return _selectedSize
                Case Else : Return 10
            End Select
        End Get
    End Property


    Public Sub RefreshButtons()

        If _App Is Nothing Then Exit Sub

        'Die Ansicht anpassen je nachdem, welches Modul angesteuert ist...
        Select Case ZielModul
            Case eModule.Karte
                cmdZielModul.Text = "Zielmodul: Karte"
                cmdShowInMap.Text = "In Karte anzeigen"
                SchaltflaechenZeigen(True, True, False)
            Case eModule.Kartenexport
                cmdZielModul.Text = "Zielmodul: Kartenexport"
                cmdShowInMap.Text = "Kartenexport starten"
                SchaltflaechenZeigen(False, False, False)
            Case Else
                cmdZielModul.Text = "Zielmodul: WebTile-Karte"
                cmdShowInMap.Text = "In WebTile-Karte anzeigen"
                SchaltflaechenZeigen(True, True, True)
        End Select
    End Sub

    Private Sub SchaltflaechenZeigen(bLayer As Boolean, bFarbe As Boolean, bGroesse As Boolean)
        ' The colour and layer rows are shown or hidden relative to the ShowInMap item.
        Dim inElement = Me.LayoutControlItemShowInMap
        ' Batches the layout changes, and the Finally block makes sure EndUpdate runs even if one
        ' of them throws.
        LayoutControl1.BeginUpdate()
        Try
            ' The size element is hidden first and then re-placed next to the colour item only
            ' when both the size and colour flags are set, for example with WebTileKarte.
            clsLayoutZeilen.ElementZeigen(Me.LayoutControlItemSize, False)
            clsLayoutZeilen.ZeileZeigen(LayoutControlItemColor, bFarbe, inElement)
            clsLayoutZeilen.ZeileZeigen(LayoutControlItem5, bLayer, inElement)
            clsLayoutZeilen.ElementZeigen(LayoutControlItemSize, bGroesse AndAlso bFarbe, LayoutControlItemColor)

        Finally
            LayoutControl1.EndUpdate()
        End Try
    End Sub


#End Region


    '------------------- Standardeinstellung -------------------------------------------------

    Private Sub ZuletztErfasste_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ListeSetFilter(clsEnums.eMenuConstants.NeuGeaenderteDaten)
    End Sub

    Private Sub ZuletztImportierte_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ListeSetFilter(clsEnums.eMenuConstants.NeuDatenDieLetzten24Stunden)
    End Sub


    Private Sub Menu_ItemClicked(sender As Object, e As EventArgs)
        Dim item As DXMenuItem = TryCast(sender, DXMenuItem)
        ' Ignores senders that are not menu items or that have no tag.
        If item Is Nothing OrElse item.Tag Is Nothing Then Exit Sub
        Select Case CInt(item.Tag)
            Case cMenu_Zielmodul_Karte
                ZielModul = eModule.Karte
            Case cMenu_Zielmodul_WebTileKarte
                ZielModul = eModule.WebTileKarte
            Case cMenu_Zielmodul_Kartenexport
                ZielModul = eModule.Kartenexport
            Case cMenu_ExportModus_Filter
                ' "Aktueller Filter" sends all list entries, while the selected entry below sends
                ' only the selected observations; ZielModul is read from the registry again when
                ' the event is raised.
                RaiseEvent ShowInMap(clsEnums.eDataSourceMode.Liste_Alle_Eintraege, ZielModul, LayerName, _selectedColor, Color.Red, PointSize)
            Case cMenu_ExportModus_Selected
                RaiseEvent ShowInMap(clsEnums.eDataSourceMode.ausgewaehlteBeobachtungen, ZielModul, LayerName, _selectedColor, Color.Red, PointSize)
        End Select
    End Sub

    Private Sub Color_ItemClicked(sender As Object, e As EventArgs)
        Dim item As DXMenuItem = TryCast(sender, DXMenuItem)
        If item Is Nothing OrElse item.Tag Is Nothing Then Exit Sub
        ' The integer tag set in AddColorItem is converted back to the colour enum.
        _selectedColor = CInt(item.Tag)
        UpdateColorButton()
        ' Saved at once, and InitControl reads it back the next time Application is set.
        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "Fundpunktfarbe", CInt(_selectedColor))
    End Sub

    Private Sub Size_ItemClicked(sender As Object, e As EventArgs)
        Dim item As DXMenuItem = TryCast(sender, DXMenuItem)
        If item Is Nothing OrElse item.Tag Is Nothing Then Exit Sub
        _selectedSize = CInt(item.Tag)
        UpdateSizeButton()
        ' Stored as a string, which is why InitControl parses it with Val.
        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "Fundpunktgroesse", CStr(_selectedSize))
    End Sub


End Class
