Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses

''' <summary>
''' Navigations-Control für den Eingabe-Workflow.
''' Ersetzt das frühere RibbonBar-Modul "Eingabe" (iBarEingabe).
'''
''' Jeder der 7 Kategorien-Buttons hat bei einem Klick rechts einen
''' Dropdown-Pfeil. Beim klick auf den Pfeil wird das Dropdown-Menü
''' geöffnet. Der Inhalt des Dropdownmenüs ist aktuell eine 
''' Zusammenfassung aller Listen von Artengruppen innerhalb der entsprechenden
''' Kategorie. Schlägt man eine der Artengruppen im Dropdownmenü an,
''' wird der Text des Buttons dynamisch geändert und die Kategorie PLUS
''' die ID-Gruppe / ID-SpezielleGruppe des ausgewählten Eintrages 
''' übergeben.
'''
''' Somit kann bei einem Klick auf die Eingabe-Buttons am Main-FMC 
''' die zu erstellende Eingabemaske geladen werden.
''' </summary>
Public Class NavBarEingabe

    ''' <summary>
    '''   Event wird ausgelöst, wenn ein Kategorie-Button angeklickt wird. Das Hauptformular
    '''   (Me.Main) sollte auf dieses Event reagieren und die Eingabeformulare erstellen und laden.
    ''' </summary>
    Public Event EingabeAddNew(ByVal ID_Kategorie As Integer, ByVal ID_Gruppe As Integer, ByVal ID_SpezielleGruppe As Integer)

    ' ---- PRIVATE TYPEN ----

    ''' <summary>
    ''' Lokaler Zustand eines Kategorie-Buttons.
    ''' Wird in Button.Tag gespeichert.
    ''' </summary>
    Private Class EingabeButtonState
        ''' <summary>
        ''' Per-button state held in Button.Tag. KategorieButton_Clicked raises EingabeAddNew from
        ''' it, so a later click on the button reopens the last chosen group. 0 means "none". Every
        ''' setter here leaves at most one of ID_Gruppe and ID_SpezielleGruppe non-zero.
        ''' </summary>
        Public Kategorie As clsEnums.eKategorie
        Public ID_Gruppe As Integer
        Public ID_SpezielleGruppe As Integer
    End Class

    ''' <summary>
    ''' Lokaler State eines Dropdown-Menüpunktes.
    ''' Wird in DXMenuItem.Tag gespeichert.
    ''' </summary>
    Private Class EingabeMenuTag
        ''' <summary>
        ''' The button is kept so a menu item knows which button to relabel and retag when it is
        ''' chosen.
        ''' </summary>
        Public Button As DevExpress.XtraEditors.DropDownButton
        Public Kategorie As clsEnums.eKategorie
        ''' <summary>
        ''' Encodes the action. 2001..2007 is "Alle…", 2101..2107 is the search, 17000 + ID_Gruppe
        ''' is a species group and 19000 + ID_SpezielleGruppe is a special group. See
        ''' MenuItem_Clicked.
        ''' </summary>
        Public ActionTag As Integer
    End Class

    ' ---- PUBLIC PROPERTIES ----

    Private _App As clsApplication

    Public Property Application As clsApplication
        Get
            Return _App
        End Get
        Set(value As clsApplication)
            ' Every assignment rebuilds all menus and resets every button to its category caption
            ' and an empty state. Assigning Nothing skips the build.
            _App = value
            'Sobald die Application gesetzt ist, das Menu aufbauen
            BuildMenus()
        End Set
    End Property

    ' ---- PRIVATE MEMBER ----

    Private _menus As New Dictionary(Of DevExpress.XtraEditors.DropDownButton, DevExpress.Utils.Menu.DXPopupMenu)

    ' ---- KONSTRUKTOR ----
    Public Sub New()
        InitializeComponent()

        ' Replaces the group caption set in the designer.
        Me.LayoutControlGroup1.Text = "Neue Beobachtung anlegen"

        ' All seven buttons share one handler, and the sender tells them apart.
        AddHandler cmdKategorie1.Click, AddressOf KategorieButton_Clicked
        AddHandler cmdKategorie2.Click, AddressOf KategorieButton_Clicked
        AddHandler cmdKategorie3.Click, AddressOf KategorieButton_Clicked
        AddHandler cmdKategorie4.Click, AddressOf KategorieButton_Clicked
        AddHandler cmdKategorie5.Click, AddressOf KategorieButton_Clicked
        AddHandler cmdKategorie6.Click, AddressOf KategorieButton_Clicked
        AddHandler cmdKategorie7.Click, AddressOf KategorieButton_Clicked

        ' Only the arrow part opens the menu, because StartMenu sets ActAsDropDown to False.
        AddHandler cmdKategorie1.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        AddHandler cmdKategorie2.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        AddHandler cmdKategorie3.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        AddHandler cmdKategorie4.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        AddHandler cmdKategorie5.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        AddHandler cmdKategorie6.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        AddHandler cmdKategorie7.ArrowButtonClick, AddressOf KategorieArrow_Clicked

    End Sub

    ''' <summary>
    ''' Baut für jeden Kategorie-Button ein DXPopupMenu auf.
    ''' Entspricht der statischen RibbonBar-Dropdown-Definition aus iBarEingabe.xml.
    ''' Wird ausgelöst, sobald die Eigenschaft Application gesetzt wurde.
    ''' </summary>
    Private Sub BuildMenus()
        'Ohne Application ist in der StartMenu-Funktion kein Login mit App.NetObject möglich!
        If _App Is Nothing Then Exit Sub

        Dim m As DevExpress.Utils.Menu.DXPopupMenu

        ' ---- Amphibien/Reptilien ----
        m = StartMenu(cmdKategorie1, clsEnums.eKategorie.Amphibien_Reptilien,
                      NORNERIO.Standard.RessourcenFiles.eIcons16.axolot16, "Alle Amphibien/Reptilien", 2001)
        ' beginGroup draws a separator between the "Alle…" item and the first species group.
        AddArtengruppe(m, cmdKategorie1, clsEnums.eKategorie.Amphibien_Reptilien, "Amphibien", 8, True)
        AddArtengruppe(m, cmdKategorie1, clsEnums.eKategorie.Amphibien_Reptilien, "Reptilien", 9, False)
        FinishMenu(m, cmdKategorie1, clsEnums.eKategorie.Amphibien_Reptilien, 2101)

        ' ---- Fische ----
        m = StartMenu(cmdKategorie2, clsEnums.eKategorie.Fische,
                      NORNERIO.Standard.RessourcenFiles.eIcons16.fish16, "Alle Fische", 2002)
        ' This category has no fixed species groups, so its menu holds only "Alle…" and the
        ' search.
        FinishMenu(m, cmdKategorie2, clsEnums.eKategorie.Fische, 2102)

        ' ---- Vögel ----
        m = StartMenu(cmdKategorie3, clsEnums.eKategorie.Voegel,
                      NORNERIO.Standard.RessourcenFiles.eIcons16.bird16, "Alle Vögel", 2004)
        FinishMenu(m, cmdKategorie3, clsEnums.eKategorie.Voegel, 2104)


        ' ---- Säugetiere ----
        m = StartMenu(cmdKategorie4, clsEnums.eKategorie.Saeugetiere,
                      NORNERIO.Standard.RessourcenFiles.eIcons16.Fledermaus16, "Alle Säugetiere", 2003)

        AddArtengruppe(m, cmdKategorie4, clsEnums.eKategorie.Saeugetiere, "Fledermäuse", 69, True)
        FinishMenu(m, cmdKategorie4, clsEnums.eKategorie.Saeugetiere, 2103)

        ' ---- Wirbellose ----
        m = StartMenu(cmdKategorie5, clsEnums.eKategorie.Wirbellose,
                      NORNERIO.Standard.RessourcenFiles.eIcons16.Bug16, "Alle wirbellosen Arten", 2005)
        AddArtengruppe(m, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Heuschrecken", 31, True)
        AddArtengruppe(m, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Käfer", 42, False)
        AddArtengruppe(m, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Libellen", 27, False)
        AddArtengruppe(m, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Mollusken (Muscheln/Schnecken)", 52, False)
        AddArtengruppe(m, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Schmetterlinge", 45, False)

        FinishMenu(m, cmdKategorie5, clsEnums.eKategorie.Wirbellose, 2105)

        ' ---- Pflanzen ----
        m = StartMenu(cmdKategorie6, clsEnums.eKategorie.Pflanzen,
                      NORNERIO.Standard.RessourcenFiles.eIcons16.Plants16, "Alle Pflanzen", 2006)

        AddArtengruppe(m, cmdKategorie6, clsEnums.eKategorie.Pflanzen, "Algen", 5, True)
        AddArtengruppe(m, cmdKategorie6, clsEnums.eKategorie.Pflanzen, "Farn- und Samenpflanzen", 3, False)
        AddArtengruppe(m, cmdKategorie6, clsEnums.eKategorie.Pflanzen, "Moose", 4, False)

        FinishMenu(m, cmdKategorie6, clsEnums.eKategorie.Pflanzen, 2106)

        ' ---- Pilze ----
        m = StartMenu(cmdKategorie7, clsEnums.eKategorie.Pilze,
                      NORNERIO.Standard.RessourcenFiles.eIcons16.Pilz16, "Alle Pilze", 2007)
        AddArtengruppe(m, cmdKategorie7, clsEnums.eKategorie.Pilze, "Flechten", 6, True)
        AddArtengruppe(m, cmdKategorie7, clsEnums.eKategorie.Pilze, "Pilze", 1, False)
        FinishMenu(m, cmdKategorie7, clsEnums.eKategorie.Pilze, 2107)

    End Sub

    ''' <summary>
    ''' Initialisiert einen Kategorie-Button und sein Dropdown-Menü.
    ''' </summary>
    ''' <param name="btn">Der zu initialisierende Kategorie-Button</param>
    ''' <param name="kat">Die Kategorie für den Button</param>
    ''' <param name="image">Das Kategorie-Icon (eIcons16)</param>
    ''' <param name="alleCaption">Menü-Text für den ersten Menüpunkt</param>
    ''' <param name="aktionID">Wert für die Aktion X000, z.B. 2001 für Amphibien/Reptilien</param>
    Private Function StartMenu(btn As DevExpress.XtraEditors.DropDownButton,
                                kat As clsEnums.eKategorie,
                                image As NORNERIO.Standard.RessourcenFiles.eIcons16,
                                alleCaption As String, ByVal aktionID As Integer) As DevExpress.Utils.Menu.DXPopupMenu
        ' Control notfalls initialisieren
        btn.Text = KategorieDefaultCaption(kat)
        ' This needs _App, which is why BuildMenus returns early without it.
        btn.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(image)
        ' A new, empty state. Until this runs (Application not yet set), the Tag is Nothing and a
        ' click on the button does nothing.
        btn.Tag = New EingabeButtonState With {.Kategorie = kat, .ID_Gruppe = 0, .ID_SpezielleGruppe = 0}
        ' Keeps the main part of the button as a plain click that raises EingabeAddNew directly.
        btn.ActAsDropDown = False
        ' The shortcut hint shows the integer value of the category enum.
        btn.ToolTip = KategorieDefaultCaption(kat) & " (Strg+" & CInt(kat) & ")"

        ' Menu selbst erzeugen
        Dim m As New DevExpress.Utils.Menu.DXPopupMenu
        ' The first item is always "Alle…". Its action ID (2001..2007) falls into Case Else in
        ' MenuItem_Clicked and resets the button to the whole category.
        m.Items.Add(CreateMenuItem(btn, kat, alleCaption, aktionID))
        Return m

    End Function

    Private Sub AddArtengruppe(menu As DevExpress.Utils.Menu.DXPopupMenu,
                                btn As DevExpress.XtraEditors.DropDownButton,
                                kat As clsEnums.eKategorie,
                                caption As String, id_Artengruppe As Integer,
                                beginGroup As Boolean)

        ' Example: "Heuschrecken" with ID 31 becomes action tag 17031, and MenuItem_Clicked
        ' subtracts 17000 to get 31 back. Only IDs 1..999 land in the 17001..17999 branch; any
        ' other ID falls into Case Else.
        menu.Items.Add(CreateMenuItem(btn, kat, caption, 17000 + id_Artengruppe, beginGroup))

    End Sub

    Private Sub FinishMenu(menu As DevExpress.Utils.Menu.DXPopupMenu,
                           btn As DevExpress.XtraEditors.DropDownButton,
                           kat As clsEnums.eKategorie, weitereAction As Integer)

        'Menüpunkt für die Suche einfügen
        menu.Items.Add(CreateMenuItem(btn, kat, "Weitere Artengruppen",
                                      weitereAction, True))
        'Menu zur Bearbeitung im Dictionary hinterlegen
        _menus(btn) = menu

    End Sub

    ' ---- PRIVATE METHODEN / FUNKTIONEN ----

    ''' <summary>
    ''' Erzeugt ein DXMenuItem mit EingabeMenuTag als Tag.
    ''' Entspricht den menuItems aus der xml-Datei des Ribbonbars
    ''' </summary>
    ''' <param name="btn">Der zugehörige DropDownButton</param>
    ''' <param name="kat">Die Kategorie</param>
    ''' <param name="caption">Der Menü-Text</param>
    ''' <param name="actionTag">Wert für die Aktion X000, z.B. 2001 für Eigabe alle Amphibien/Reptilien</param>
    Private Function CreateMenuItem(btn As DevExpress.XtraEditors.DropDownButton,
                                    kat As clsEnums.eKategorie,
                                    caption As String,
                                    actionTag As Integer,
                                    Optional beginGroup As Boolean = False) As DevExpress.Utils.Menu.DXMenuItem

        ' Every item uses the same handler, and the EingabeMenuTag in Tag carries the meaning.
        Dim item As New DevExpress.Utils.Menu.DXMenuItem(caption, AddressOf MenuItem_Clicked)
        item.Tag = New EingabeMenuTag With {.Button = btn, .Kategorie = kat, .ActionTag = actionTag}
        item.BeginGroup = beginGroup
        Return item

    End Function

    ''' <summary>
    ''' Klick auf einen der Kategorie-Buttons (cmd...)
    ''' Aktuell wird keine Suchfunktion sondern direkt der Ladeprozess 
    ''' angestossen. 
    ''' </summary>
    Private Sub KategorieButton_Clicked(sender As Object, e As EventArgs)

        ' Unexpected senders are ignored silently.
        Dim btn = TryCast(sender, DevExpress.XtraEditors.DropDownButton)
        If btn Is Nothing Then Exit Sub
        'EingabeButtonState aus dem Tag des Buttons lesen
        Dim state = TryCast(btn.Tag, EingabeButtonState)
        ' Nothing is raised before BuildMenus has stored a state in the Tag.
        If state Is Nothing Then Exit Sub

        'Das Add-New Event auslösen
        RaiseEvent EingabeAddNew(state.Kategorie, state.ID_Gruppe, state.ID_SpezielleGruppe)

    End Sub

    ''' <summary>
    ''' Ereignishandler für einen Klick auf den Dropdown-Pfeil eines Kategorie-Buttons.
    ''' Zeigt das zugehörige Dropdown-Menü unterhalb des Buttons an.
    ''' </summary>
    Private Sub KategorieArrow_Clicked(sender As Object, e As EventArgs)

        Dim btn = TryCast(sender, DevExpress.XtraEditors.DropDownButton)
        If btn Is Nothing Then Exit Sub

        Dim m As DevExpress.Utils.Menu.DXPopupMenu = Nothing

        ' Before Application is set there is no entry, so the arrow does nothing. The popup opens
        ' at (0, Height) relative to the button, directly below it.
        If _menus.TryGetValue(btn, m) AndAlso m IsNot Nothing Then
            'DropDown-Menü zeigen
            m.ShowPopup(btn, New Drawing.Point(0, btn.Height))

        End If

    End Sub

    ''' <summary>
    ''' Ereignishandler für einen Klick auf ein Menü-Item.
    ''' Aktualisiert den Button-Text und den Tag (ID_Artengruppe).
    ''' </summary>
    Private Sub MenuItem_Clicked(sender As Object, e As EventArgs)

        Dim item = TryCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        If item Is Nothing Then Exit Sub

        Dim et = TryCast(item.Tag, EingabeMenuTag)
        If et Is Nothing Then Exit Sub

        ' The ranges do not overlap, so their order does not matter. Anything outside them,
        ' including the "Alle…" IDs 2001..2007, goes to Case Else.
        Select Case et.ActionTag
            Case 2101 To 2107
                'Suche öffnen
                SearchArtengruppe(et.Kategorie, et.Button)

            ' 17001..17999 covers group IDs 1..999.
            Case 17001 To 17999
                'Artengruppe ausgewählt
                Dim id_Artengruppe As Integer = et.ActionTag - 17000
                SetButtonToArtengruppe(et.Button, et.Kategorie, id_Artengruppe)
                RaiseEvent EingabeAddNew(et.Kategorie, id_Artengruppe, 0)

            ' 19001..28999 covers special group IDs 1..9999.
            Case 19001 To 28999
                'spezielle Artengruppe ausgewählt
                Dim id_SpezielleArtengruppe As Integer = et.ActionTag - 19000
                SetButtonToSpezielleArtengruppe(et.Button, et.Kategorie, id_SpezielleArtengruppe)
                RaiseEvent EingabeAddNew(et.Kategorie, 0, id_SpezielleArtengruppe)

            Case Else
                'Den Button auf "Alle..." zurücksetzen und
                'reguläre Gruppe anlegen
                ResetButtonToKategorie(et.Button, et.Kategorie)
                ' Both IDs are 0, which means the whole category with no group.
                RaiseEvent EingabeAddNew(et.Kategorie, 0, 0)

        End Select

    End Sub
    ''' <summary>
    ''' Aktualisiert die Buttons in der Kategorie entsprechend der ausgewählten
    ''' Artengruppe - Text und Status-Variable. 
    ''' </summary>
    ''' <param name="btn"></param>
    ''' <param name="kat"></param>
    ''' <param name="id_Artengruppe"></param>
    Private Sub SetButtonToArtengruppe(ByVal btn As DevExpress.XtraEditors.DropDownButton,
                                        ByVal kat As clsEnums.eKategorie, id_Artengruppe As Integer)

        'Die Schaltfläche aktualisieren
        btn.Text = CStr(NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.MemoryData.GetValue(
            clsMemoryData.eMemoryDataType.App_Gruppe, CStr(id_Artengruppe), clsEnums.eSprache.Deutsch), ""))
        ' The Tag gets a new state object instead of changing the old one, and the special group
        ' is cleared.
        btn.Tag = New EingabeButtonState With {.Kategorie = kat, .ID_Gruppe = id_Artengruppe, .ID_SpezielleGruppe = 0}

    End Sub

    ''' <summary>
    ''' Aktualisiert die Buttons in der Kategorie entsprechend der ausgewählten
    ''' speziellen Artengruppe - Text und Status-Variable. 
    ''' </summary>
    ''' <param name="btn"></param>
    ''' <param name="kat"></param>
    ''' <param name="id_SpezielleGruppe"></param>
    Private Sub SetButtonToSpezielleArtengruppe(btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie, id_SpezielleGruppe As Integer)

        'Die Schaltfläche aktualisieren
        btn.Text = CStr(NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "Artengruppe", "tblSpezielleArtengruppen", "ID_SpezielleGruppe=" & CStr(id_SpezielleGruppe), 0, Nothing, True), ""))
        ' Mirror of SetButtonToArtengruppe. Only the special group ID is kept and ID_Gruppe is
        ' cleared.
        btn.Tag = New EingabeButtonState With {.Kategorie = kat, .ID_Gruppe = 0, .ID_SpezielleGruppe = id_SpezielleGruppe}

    End Sub

    ''' <summary>
    ''' Den Button wieder auf den Kategorien-Text zurücksetzen, ID_Gruppe und
    ''' ID_SpezielleGruppe auf 0 zurücksetzen!
    ''' </summary>
    ''' <param name="btn"></param>
    ''' <param name="kat"></param>
    Private Sub ResetButtonToKategorie(btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie)

        btn.Text = KategorieDefaultCaption(kat)
        btn.Tag = New EingabeButtonState With {.Kategorie = kat, .ID_Gruppe = 0, .ID_SpezielleGruppe = 0}
    End Sub

    ''' <summary>
    ''' Öffnet den Suchdialog innerhalb einer Kategorie um eine Artengruppe zu suchen
    ''' Die Suchergebnisse werden um die speziellen Artengruppen erweitert. 
    ''' </summary>
    Private Sub SearchArtengruppe(kat As clsEnums.eKategorie, btn As DevExpress.XtraEditors.DropDownButton)

        ' The table and the value member come from the same dataset type, so IndexColumn matches a
        ' column of the table.
        Dim tableArtengruppen As DataTable = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.ListSearch_Artengruppen, False, kat)
        Dim valueMember As String = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.ListSearch_Artengruppen)

        ' Without a table no dialog opens, and the button stays unchanged.
        If tableArtengruppen Is Nothing Then Exit Sub

        ' Using disposes the dialog on every Exit Sub path below.
        Using frm As New NORNERIO.Standard.Components.Forms.DevEx.frmListSearch("", "")
            _App.NetObjects.Functions.SetStyle_ListSearch(frm, _App)

            frm.Datatable = tableArtengruppen
            frm.IndexColumn = valueMember

            frm.Text = "Artengruppe auswählen"
            frm.HeaderTitle = "Weitere Artengruppen (" & KategorieDefaultCaption(kat) & ")"
            frm.ShowIndexColumn = False
            frm.VisibleColumns.Clear()
            ' Only the group name is shown. The ID columns stay hidden but remain readable through
            ' SelectedValue.
            frm.VisibleColumns.Add("Gruppe")
            frm.ExcludeSearchColumns.Clear()
            ' Excluded from the text search.
            frm.ExcludeSearchColumns.Add("STDTableRow")
            frm.MultiSelect = False

            frm.ShowIcon = True
            ' Cancelling leaves the button and its state unchanged and raises no event.
            If Not frm.ShowDialog(Me) = DialogResult.OK Then
                Exit Sub
            End If

            ' ID_Gruppe is checked first. A row with both IDs positive is therefore treated as a
            ' normal group.
            Dim id_Artengruppe As String = CStr(NORNERIO.Standard.Components.clsGlobalFunctions.NZ(frm.SelectedValue("ID_Gruppe"), ""))
            ' AndAlso short-circuits, so CInt only runs after IsNumber has passed. Only values
            ' above 0 count as a selection.
            If Not id_Artengruppe Is Nothing AndAlso
                NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(id_Artengruppe) AndAlso CInt(id_Artengruppe) > 0 Then
                SetButtonToArtengruppe(btn, kat, CInt(id_Artengruppe))
                RaiseEvent EingabeAddNew(kat, CInt(id_Artengruppe), 0)
                Exit Sub
            End If

            ' Reached only when the row has no positive ID_Gruppe. If neither ID is positive, the
            ' dialog closes without any change or event.
            id_Artengruppe = CStr(NORNERIO.Standard.Components.clsGlobalFunctions.NZ(frm.SelectedValue("ID_SpezielleGruppe"), ""))
            If Not id_Artengruppe Is Nothing AndAlso
                NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(id_Artengruppe) AndAlso CInt(id_Artengruppe) > 0 Then
                SetButtonToSpezielleArtengruppe(btn, kat, CInt(id_Artengruppe))
                RaiseEvent EingabeAddNew(kat, 0, CInt(id_Artengruppe))
                Exit Sub
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Gibt für eine Kategorie den der Standard-Text zurück.
    ''' </summary>
    Private Function KategorieDefaultCaption(kat As clsEnums.eKategorie) As String
        ' Captions are used for the button text, the tooltip and the search header. A category not
        ' listed here yields an empty caption. StartMenu overwrites the designer texts, for
        ' example "Amphibien / Reptilien" becomes "Amphibien/Reptilien".
        Select Case kat
            Case clsEnums.eKategorie.Amphibien_Reptilien : Return "Amphibien/Reptilien"
            Case clsEnums.eKategorie.Fische : Return "Fische"
            Case clsEnums.eKategorie.Saeugetiere : Return "Säugetiere"
            Case clsEnums.eKategorie.Voegel : Return "Vögel"
            Case clsEnums.eKategorie.Wirbellose : Return "Wirbellose"
            Case clsEnums.eKategorie.Pflanzen : Return "Pflanzen"
            Case clsEnums.eKategorie.Pilze : Return "Pilze"
            Case Else : Return ""
        End Select
    End Function

End Class
