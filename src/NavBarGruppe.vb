' Builds a panel of seven category drop-down buttons and one group-observation button, and turns
' clicks on them into requests to create a new observation. Assigning Application builds one popup
' menu per category button and stores it in _menus. Each button's Tag holds the category and
' optional species group that a plain click reports. Menu items carry an EingabeMenuTag whose
' ActionTag number picks the branch in MenuItem_Clicked: all species, one fixed species group, or
' a search dialog. Choosing a group rewrites the button's caption and Tag, so later plain clicks
' repeat that choice until "Alle" is picked again.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.RessourcenFiles

Public Class NavBarGruppe
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase


#Region "Events"

    ''' <summary>
    ''' AddNew-Event
    ''' </summary>
    ''' <param name="ID_Kategorie"></param>
    ''' <param name="ID_Gruppe"></param>
    ''' <param name="ID_SpezielleGruppe"></param>
    ''' <remarks></remarks>
    Public Event EingabeAddNew(ID_Kategorie As Integer, ID_Gruppe As Integer, ID_SpezielleGruppe As Integer)

    ''' <summary>
    ''' Event wegen Gruppenbeobachtung
    ''' </summary>
    ''' <remarks></remarks>
    Public Event GruppeAddNew()

#End Region

#Region "Interne Klassen"

    ''' <summary>
    ''' Holds what a plain click on a category button reports; the methods here set at most one of
    ''' ID_Gruppe and ID_SpezielleGruppe, and the other stays 0.
    ''' </summary>
    Private Class EingabeButtonState
        Public Kategorie As clsEnums.eKategorie
        Public ID_Gruppe As Integer
        Public ID_SpezielleGruppe As Integer
    End Class

    ''' <summary>
    ''' Attached to every popup item so the single shared handler knows which button to update,
    ''' which category applies and which action the number encodes.
    ''' </summary>
    Private Class EingabeMenuTag
        Public Button As DevExpress.XtraEditors.DropDownButton
        Public Kategorie As clsEnums.eKategorie
        Public ActionTag As Integer
    End Class

#End Region

#Region "Membervariablen"

    Private _App As clsApplication
    ''' <summary>
    ''' One popup per category button, keyed by the button itself; FinishMenu fills it and
    ''' KategorieArrow_Clicked reads it.
    ''' </summary>
    Private _menus As New Dictionary(Of DevExpress.XtraEditors.DropDownButton, DevExpress.Utils.Menu.DXPopupMenu)

#End Region

#Region "Public"

    Public Property Application As clsApplication
        Get
            Return _App
        End Get

        Set(value As clsApplication)
            _App = value
            ' Every assignment rebuilds all menus and resets captions and Tags to the category
            ' defaults, which drops any group chosen earlier on a button.
            BuildMenus()
        End Set
    End Property

#End Region

#Region "Allgemeines"

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        LayoutControlGroup1.Text = "Neue Beobachtung anlegen"

        cmdNeueGruppe.Text = "Neue Gruppenbeobachtung"

        cmdNeueGruppe.ToolTip = "Neue Gruppenbeobachtung (Strg+8)"
        ' Builds a bold copy of the current font; UseFont must also be set or the appearance font
        ' is not applied.
        cmdNeueGruppe.Appearance.Font = New Font(cmdNeueGruppe.Appearance.Font, FontStyle.Bold)
        cmdNeueGruppe.Appearance.Options.UseFont = True
        ' The seven category buttons share one click handler and one arrow handler, and those
        ' handlers tell the buttons apart by sender.
        AddHandler cmdNeueGruppe.Click, AddressOf NeueGruppe_Clicked

        ' Amphibien/Reptilien
        AddHandler cmdKategorie1.Click, AddressOf KategorieButton_Clicked
        ' Fische
        AddHandler cmdKategorie2.Click, AddressOf KategorieButton_Clicked
        ' Vögel
        AddHandler cmdKategorie3.Click, AddressOf KategorieButton_Clicked
        ' Säugetiere
        AddHandler cmdKategorie4.Click, AddressOf KategorieButton_Clicked
        ' Wirbellose
        AddHandler cmdKategorie5.Click, AddressOf KategorieButton_Clicked
        ' Pflanzen
        AddHandler cmdKategorie6.Click, AddressOf KategorieButton_Clicked
        ' Pilze
        AddHandler cmdKategorie7.Click, AddressOf KategorieButton_Clicked

        ' Amphibien/Reptilien
        AddHandler cmdKategorie1.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        ' Fische
        AddHandler cmdKategorie2.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        ' Vögel
        AddHandler cmdKategorie3.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        ' Säugetiere
        AddHandler cmdKategorie4.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        ' Wirbellose
        AddHandler cmdKategorie5.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        ' Pflanzen
        AddHandler cmdKategorie6.ArrowButtonClick, AddressOf KategorieArrow_Clicked
        ' Pilze
        AddHandler cmdKategorie7.ArrowButtonClick, AddressOf KategorieArrow_Clicked

    End Sub

    Private Sub NeueGruppe_Clicked(sender As Object, e As EventArgs)
        RaiseEvent GruppeAddNew()
    End Sub

    Private Sub BuildMenus()
        ' StartMenu and the lookups read resources through _App, so nothing can be built before it
        ' is assigned.
        If _App Is Nothing Then Return

        ' Amphibien/Reptilien
        Dim menu = StartMenu(cmdKategorie1, clsEnums.eKategorie.Amphibien_Reptilien, eIcons16.TierAmphibien, "Alle Amphibien/Reptilien", 2001)
        ' Example: Amphibien has group id 8, so its item gets ActionTag 17008, which
        ' MenuItem_Clicked maps back to group 8. True draws a separator above it, splitting it
        ' from the "Alle" entry.
        AddArtengruppe(menu, cmdKategorie1, clsEnums.eKategorie.Amphibien_Reptilien, "Amphibien", 8, True)
        AddArtengruppe(menu, cmdKategorie1, clsEnums.eKategorie.Amphibien_Reptilien, "Reptilien", 9, False)
        FinishMenu(menu, cmdKategorie1, clsEnums.eKategorie.Amphibien_Reptilien, 2101)

        ' Fische
        menu = StartMenu(cmdKategorie2, clsEnums.eKategorie.Fische, eIcons16.TierFische, "Alle Fische", 2002)
        ' Fische and Vögel get only the "Alle" entry and the "Weitere Artengruppen" entry.
        FinishMenu(menu, cmdKategorie2, clsEnums.eKategorie.Fische, 2102)

        ' Vögel
        menu = StartMenu(cmdKategorie3, clsEnums.eKategorie.Voegel, eIcons16.TierVoegel, "Alle Vögel", 2004)
        FinishMenu(menu, cmdKategorie3, clsEnums.eKategorie.Voegel, 2104)

        ' Säugetiere
        menu = StartMenu(cmdKategorie4, clsEnums.eKategorie.Saeugetiere, eIcons16.TierSaeugetiere, "Alle Säugetiere", 2003)
        AddArtengruppe(menu, cmdKategorie4, clsEnums.eKategorie.Saeugetiere, "Fledermäuse", 69, True)
        FinishMenu(menu, cmdKategorie4, clsEnums.eKategorie.Saeugetiere, 2103)

        ' Wirbellose
        menu = StartMenu(cmdKategorie5, clsEnums.eKategorie.Wirbellose, eIcons16.TierWirbellose, "Alle wirbellosen Arten", 2005)
        AddArtengruppe(menu, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Heuschrecken", 31, True)
        AddArtengruppe(menu, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Käfer", 42, False)
        AddArtengruppe(menu, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Libellen", 27, False)
        AddArtengruppe(menu, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Mollusken (Muscheln/Schnecken)", 52, False)
        AddArtengruppe(menu, cmdKategorie5, clsEnums.eKategorie.Wirbellose, "Schmetterlinge", 45, False)
        FinishMenu(menu, cmdKategorie5, clsEnums.eKategorie.Wirbellose, 2105)

        ' Pflanzen
        menu = StartMenu(cmdKategorie6, clsEnums.eKategorie.Pflanzen, eIcons16.TierPflanzen, "Alle Pflanzen", 2006)
        AddArtengruppe(menu, cmdKategorie6, clsEnums.eKategorie.Pflanzen, "Algen", 5, True)
        AddArtengruppe(menu, cmdKategorie6, clsEnums.eKategorie.Pflanzen, "Farn- und Samenpflanzen", 3, False)
        AddArtengruppe(menu, cmdKategorie6, clsEnums.eKategorie.Pflanzen, "Moose", 4, False)
        FinishMenu(menu, cmdKategorie6, clsEnums.eKategorie.Pflanzen, 2106)

        ' Pilze
        menu = StartMenu(cmdKategorie7, clsEnums.eKategorie.Pilze, eIcons16.TierPilze, "Alle Pilze", 2007)
        AddArtengruppe(menu, cmdKategorie7, clsEnums.eKategorie.Pilze, "Flechten", 6, True)
        AddArtengruppe(menu, cmdKategorie7, clsEnums.eKategorie.Pilze, "Pilze", 1, False)
        FinishMenu(menu, cmdKategorie7, clsEnums.eKategorie.Pilze, 2107)

    End Sub

#End Region

#Region "Menüs"

    ''' <summary>
    ''' Resets the button's caption, icon and state to the bare category, so rebuilding clears any
    ''' earlier group choice. The tooltip's shortcut number is the enum's integer value. The first
    ''' item is the "Alle" entry, whose action number falls through to Case Else in
    ''' MenuItem_Clicked.
    ''' </summary>
    Private Function StartMenu(btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie, image As eIcons16, alleCaption As String, alleAction As Integer) As DevExpress.Utils.Menu.DXPopupMenu
        btn.Text = KategorieDefaultCaption(kat)
        btn.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(image)

        btn.Tag = New EingabeButtonState() With {.Kategorie = kat}

        ' With ActAsDropDown off, the button body and the arrow fire separate events: the body
        ' raises EingabeAddNew and the arrow opens the popup.
        btn.ActAsDropDown = False
        btn.ToolTip = KategorieDefaultCaption(kat) & " (Strg+" & CInt(kat) & ")"

        Dim Menu = New DevExpress.Utils.Menu.DXPopupMenu()

        Menu.Items.Add(CreateMenuItem(btn, kat, alleCaption, alleAction))

        Return Menu
    End Function

    Private Sub AddArtengruppe(menu As DevExpress.Utils.Menu.DXPopupMenu, btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie, caption As String, id_Artengruppe As Integer, beginGroup As Boolean)
        ' Group ids must lie between 1 and 999 to land in the 17001 to 17999 range that
        ' MenuItem_Clicked decodes; an id of 1000 would give 18000 and be treated as "Alle".
        menu.Items.Add(CreateMenuItem(btn, kat, caption, 17000 + id_Artengruppe, beginGroup))
    End Sub

    Private Sub FinishMenu(menu As DevExpress.Utils.Menu.DXPopupMenu, btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie, weitereAction As Integer)
        menu.Items.Add(CreateMenuItem(btn, kat, "Weitere Artengruppen", weitereAction, True))
        ' Indexer assignment replaces an earlier menu for the same button, so repeated BuildMenus
        ' calls do not fail on duplicate keys.
        _menus(btn) = menu
    End Sub

    Private Function CreateMenuItem(btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie, caption As String, actionTag As Integer, Optional beginGroup As Boolean = False) As DevExpress.Utils.Menu.DXMenuItem
        ' Every item uses MenuItem_Clicked, so the tag record is the only thing that tells the
        ' items apart.
        Dim menuItem As New DevExpress.Utils.Menu.DXMenuItem(caption, AddressOf MenuItem_Clicked) With {
            .Tag = New EingabeMenuTag() With {
                .Button = btn,
                .Kategorie = kat,
                .ActionTag = actionTag},
                .BeginGroup = beginGroup}
        Return menuItem
    End Function

#End Region

#Region "Klickverhalten"

    Private Sub KategorieButton_Clicked(sender As Object, e As EventArgs)
        Dim btn = TryCast(sender, DevExpress.XtraEditors.DropDownButton)
        If btn Is Nothing Then Exit Sub

        ' StartMenu is where this class first assigns the state; if Tag holds anything else, the
        ' click is ignored.
        Dim state = TryCast(btn.Tag, EingabeButtonState)
        If state Is Nothing Then Exit Sub

        ' Reports the stored choice. After Heuschrecken was picked, for example, this raises
        ' (Wirbellose, 31, 0).
        RaiseEvent EingabeAddNew(state.Kategorie, state.ID_Gruppe, state.ID_SpezielleGruppe)
    End Sub

    Private Sub KategorieArrow_Clicked(sender As Object, e As EventArgs)
        Dim btn = TryCast(sender, DevExpress.XtraEditors.DropDownButton)
        If btn Is Nothing Then Exit Sub

        Dim menu As DevExpress.Utils.Menu.DXPopupMenu = Nothing
        ' A button with no built menu, such as before Application is set, opens nothing.
        If _menus.TryGetValue(btn, menu) AndAlso menu IsNot Nothing Then
            ' The point is relative to the button, so the popup opens under its bottom-left
            ' corner.
            menu.ShowPopup(btn, New Point(0, btn.Height))
        End If
    End Sub

#Region "Menüaktionen"

    Private Sub MenuItem_Clicked(sender As Object, e As EventArgs)
        Dim mitem = TryCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        If mitem Is Nothing Then Exit Sub

        Dim tag = TryCast(mitem.Tag, EingabeMenuTag)

        If tag Is Nothing Then Exit Sub

        ' Any value outside the three ranges, such as the "Alle" tags 2001 to 2007, reaches Case
        ' Else.
        Select Case tag.ActionTag
            Case 2101 To 2107
                ' Suche starten
                SearchArtengruppe(tag.Kategorie, tag.Button)
            Case 17001 To 17999
                ' Bestimmte Artengruppe ist ausgewählt
                Dim ID_Artengruppe As Integer = tag.ActionTag - 17000
                SetButtonToArtengruppe(tag.Button, tag.Kategorie, ID_Artengruppe)
                RaiseEvent EingabeAddNew(tag.Kategorie, ID_Artengruppe, 0)
            Case 19001 To 28999
                ' Bestimmte spezielle Artengruppe ist ausgewählt
                Dim ID_SpezielleGruppe As Integer = tag.ActionTag - 19000
                SetButtonToSpezielleArtengruppe(tag.Button, tag.Kategorie, ID_SpezielleGruppe)
                RaiseEvent EingabeAddNew(tag.Kategorie, 0, ID_SpezielleGruppe)
            Case Else
                ' "Alle" ist ausgewählt
                ResetButtonToKategorie(tag.Button, tag.Kategorie)
                RaiseEvent EingabeAddNew(tag.Kategorie, 0, 0)
        End Select

    End Sub

    Private Sub SetButtonToArtengruppe(btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie, id_Artengruppe As Integer)
        ' Anzeigetext anpassen
        btn.Text = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.MemoryData.GetValue(clsMemoryData.eMemoryDataType.Value_Artengruppe, CStr(id_Artengruppe), clsEnums.eSprache.GER), "")

        ' A new state object replaces the old one, so a special-group id left from an earlier
        ' choice is reset to 0.
        btn.Tag = New EingabeButtonState() With {
            .Kategorie = kat,
            .ID_Gruppe = id_Artengruppe
        }
    End Sub

    Private Sub SetButtonToSpezielleArtengruppe(btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie, id_SpezielleGruppe As Integer)
        ' Anzeigetext anpassen
        btn.Text = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "Artengruppe", "tblSpezielleArtengruppen", "ID_SpezielleGruppe=" & id_SpezielleGruppe, 0, Nothing, True), "")

        ' As with the normal group, the fresh object clears any ID_Gruppe from an earlier choice.
        btn.Tag = New EingabeButtonState() With {
            .Kategorie = kat,
            .ID_SpezielleGruppe = id_SpezielleGruppe
        }
    End Sub

    Private Sub ResetButtonToKategorie(btn As DevExpress.XtraEditors.DropDownButton, kat As clsEnums.eKategorie)
        btn.Text = KategorieDefaultCaption(kat)
        btn.Tag = New EingabeButtonState() With {
            .Kategorie = kat
        }
    End Sub

    ''' <summary>
    ''' Loads the category's standard group list and lets the user pick one row. ID_Gruppe is tried
    ''' before ID_SpezielleGruppe, and the first positive numeric value wins. If neither is
    ''' positive, the button stays unchanged and no event is raised.
    ''' </summary>
    Private Sub SearchArtengruppe(kat As clsEnums.eKategorie, btn As DevExpress.XtraEditors.DropDownButton)

        Dim Table As System.Data.DataTable = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.Artengruppe_Standard, False, CInt(kat), clsEnums.eAddInType.None, "", "")
        Dim IndexColumn As String = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.Artengruppe_Standard)

        ' A missing table ends the search before any dialog is shown.
        If Table Is Nothing Then Exit Sub

        Using f As New NORNERIO.Standard.Components.Forms.DevEx.frmListSearch("", "")
            _App.NetObjects.Functions.SetStyle_ListSearch(f, _App)
            With f
                .Datatable = Table
                .IndexColumn = IndexColumn
                .Text = "Artengruppe auswählen"
                .HeaderTitle = "Weitere Artengruppen (" & KategorieDefaultCaption(kat) & ")"
                .ShowIndexColumn = False
                ' Only the Gruppe column is shown; the hidden index column still identifies the
                ' chosen row.
                .VisibleColumns.Clear()
                .VisibleColumns.Add("Gruppe")
                .ExcludeSearchColumns.Clear()
                ' Keeps the STDTableRow column out of the text search.
                .ExcludeSearchColumns.Add("STDTableRow")
                .MultiSelect = False
                .ShowIcon = True
                ' On cancel, leaving the Using block still disposes the form, and the button keeps
                ' its previous state.
                If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            End With

            Dim ID_Gruppe As String = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(f.SelectedValue("ID_Gruppe"), "")

            ' AndAlso short-circuits, so CInt only runs once IsNumber has accepted the text.
            If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(ID_Gruppe) AndAlso CInt(ID_Gruppe) > 0 Then
                SetButtonToArtengruppe(btn, kat, CInt(ID_Gruppe))
                RaiseEvent EingabeAddNew(kat, CInt(ID_Gruppe), 0)
                Exit Sub
            End If

            Dim ID_SpezielleGruppe As String = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(f.SelectedValue("ID_SpezielleGruppe"), "")

            ' Tried only when the row had no positive ID_Gruppe.
            If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(ID_SpezielleGruppe) AndAlso CInt(ID_SpezielleGruppe) > 0 Then
                SetButtonToSpezielleArtengruppe(btn, kat, CInt(ID_SpezielleGruppe))
                RaiseEvent EingabeAddNew(kat, 0, CInt(ID_SpezielleGruppe))
                Exit Sub
            End If

        End Using

    End Sub

#End Region

#End Region

#Region "Methoden"

    ''' <summary>
    ''' Any other category value gives an empty string, which leaves a blank caption and a tooltip
    ''' that begins with " (Strg+".
    ''' </summary>
    Private Function KategorieDefaultCaption(kat As clsEnums.eKategorie) As String
        Select Case kat
            Case clsEnums.eKategorie.Amphibien_Reptilien
                Return "Amphibien/Reptilien"
            Case clsEnums.eKategorie.Fische
                Return "Fische"
            Case clsEnums.eKategorie.Saeugetiere
                Return "Säugetiere"
            Case clsEnums.eKategorie.Voegel
                Return "Vögel"
            Case clsEnums.eKategorie.Wirbellose
                Return "Wirbellose"
            Case clsEnums.eKategorie.Pflanzen
                Return "Pflanzen"
            Case clsEnums.eKategorie.Pilze
                Return "Pilze"
            Case Else
                Return ""
        End Select
    End Function

#End Region

End Class
