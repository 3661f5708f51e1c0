' Builds the controls of the reference-maintenance part of the main ribbon. Each
' Create_Referenzpflege_* routine receives a ribbon page group and fills it through the shared
' _Ribbon helper with buttons, drop-down menus, captions and combo boxes. Every plain button and
' drop-menu entry gets a numeric ID together with Menu_Clicked. The drop buttons that only open a
' menu get neither. The combo boxes for list selection and species-profile maintenance are stored
' in class members so code outside these builders can reach them. In the list-selection group, one
' caption width is measured by BeschriftungsBreite and shared by all captions added through
' AddSpaltenBeschriftung.
Option Explicit On
Option Infer On
Option Strict On

Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.Utils

Partial Public Class clsMainRibbon

#Region "Deklarationsteil"

#Region "Listenauswahl"

#End Region

#Region "Artensteckbriefpflege"

#End Region

#End Region

#Region "Funktionen"

#Region "Ansicht"

    ''' <summary>
    ''' Fills the view/tools group for species lists: a small drop-down that picks the species
    ''' display mode and two small buttons that add EU nomenclature and Red List entries.
    ''' </summary>
    Private Sub Create_Referenzpflege_ToolsArten(ByRef RibbonGroup As RibbonPageGroup)

        With _Ribbon
            ' The drop-down only opens its menu and gets no Menu_Clicked; the entries below are
            ' what carry the action.
            Dim UmbennenDropDown = .AddSmallDropDownButton(RibbonGroup, "Ansicht" & vbNewLine & "Artenauswahl", 10545, 0, eIcons16.Ansicht, eIcons32.Ansicht, "Legt die Anzeige der Artnamen fest.", "Ansicht Artenauswahl", Keys.None, "N")

            ' The menu texts come from the descriptions of clsEnums.eArtDisplayModus, so renaming
            ' a description changes the caption here. The IDs run 30301 to 30307 in the same order
            ' as the seven modes listed, so any mapping from ID back to mode depends on that
            ' order.
            _Ribbon.AddDropMenuItem(UmbennenDropDown, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Standard), 30301, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(UmbennenDropDown, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Kurzform), 30302, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(UmbennenDropDown, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Gruppiert), 30303, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(UmbennenDropDown, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Wiss_Name), 30304, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(UmbennenDropDown, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Dtsch_Name), 30305, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(UmbennenDropDown, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.EU_Nummer), 30306, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(UmbennenDropDown, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Kurzform_Dtsch), 30307, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

            ' The key tips "E" and "R" let these two buttons be reached from the keyboard once
            ' ribbon key tips are shown.
            .AddSmallButton(RibbonGroup, "EU-Nomen" & vbNewLine & "ergänzen", 10516, 0, eIcons16.Realisieren1, eIcons32.EUNomen, "Ergänzt die EU-Nomenklatur.", "EU-Nomen ergänzen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddSmallButton(RibbonGroup, "Rote Liste" & vbNewLine & "ergänzen", 10518, 0, eIcons16.Realisieren1, eIcons32.EUNomen, "Ergänzt Rote-Liste-Einträge.", "Rote Liste ergänzen", Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked, False)

        End With

    End Sub

    ''' <summary>
    ''' Adds the large buttons for column configuration, geographic and place-search elements, and
    ''' loading and saving the configuration in three forms (plain, XML, Excel). It also adds the
    ''' two buttons that take over used or all configuration values.
    ''' </summary>
    Private Sub Create_Referenzpflege_Tools(ByRef RibbonGroup As RibbonPageGroup)

        With _Ribbon
            .AddBigButton(RibbonGroup, "Spalten-" & vbNewLine & "konfiguration", 10503, 0, eIcons16.NONE, eIcons32.Spaltenkonfiguration, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Geographische" & vbNewLine & "Elemente", 10517, 0, eIcons16.NONE, eIcons32.Planungsgebiet, "Fügt geographische Elemente hinzu.", "Geographische Elemente", Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Ortssuche" & vbNewLine & "Elemente", 10546, 0, eIcons16.NONE, eIcons32.Suchen, "Fügt Ortssuche-Elemente hinzu.", "Ortssuche Elemente", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
            ' The six load/save buttons from here on have an empty key tip, so they get no key-tip
            ' letter. Their IDs are not consecutive in the order they are added: 10541, 10542 and
            ' then 10547 to 10550.
            .AddBigButton(RibbonGroup, "Konfiguration" & vbNewLine & "laden", 10541, 0, eIcons16.NONE, eIcons32.Laden, "Lädt die Anwendungskonfiguration.", "Konfiguration laden", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Konfiguration" & vbNewLine & "speichern", 10542, 0, eIcons16.NONE, eIcons32.Speichern, "Speichert die Anwendungskonfiguration.", "Konfiguration speichern", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Konfiguration" & vbNewLine & "laden (XML)", 10547, 0, eIcons16.NONE, eIcons32.Laden, "Lädt die Konfiguration aus XML.", "Konfiguration laden (XML)", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Konfiguration" & vbNewLine & "speichern (XML)", 10548, 0, eIcons16.NONE, eIcons32.Speichern, "Speichert die Konfiguration als XML.", "Konfiguration speichern (XML)", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Konfiguration" & vbNewLine & "laden (Excel)", 10549, 0, eIcons16.NONE, eIcons32.Laden, "Lädt die Konfiguration aus Excel.", "Konfiguration laden (Excel)", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Konfiguration" & vbNewLine & "speichern (Excel)", 10550, 0, eIcons16.NONE, eIcons32.Speichern, "Speichert die Konfiguration als Excel.", "Konfiguration speichern (Excel)", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Verwendete" & vbNewLine & "übernehmen", 10544, 0, eIcons16.NONE, eIcons32.Uebernehmen, "Übernimmt die verwendeten Konfigurationswerte.", "Verwendete übernehmen", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Alle" & vbNewLine & "übernehmen", 10543, 0, eIcons16.NONE, eIcons32.UebernehmenAlle, "Übernimmt alle Konfigurationswerte.", "Alle übernehmen", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
        End With

    End Sub

#End Region

#Region "Listenauswahl"

    ''' <summary>
    ''' ThreeRows is set before any item is added. The three captions are added first and the three
    ''' combos after them, so the captions fill one column of three and the combos the next, with
    ''' each caption level with its combo. Reordering these calls breaks the pairing.
    ''' </summary>
    Private Sub Create_Referenzpflege_Listenauswahl(ByRef RibbonGroup As RibbonPageGroup)

        RibbonGroup.ItemsLayout = RibbonPageGroupItemsLayout.ThreeRows

        ' The width is measured from the same three strings that the captions show below. If a
        ' caption text changes, it must also change here, or the longest label may be cut off.
        Dim Breite = BeschriftungsBreite("Referenzliste", "Biotopliste", "Benutzer-Referenzen")

        AddSpaltenBeschriftung(RibbonGroup, "Referenzliste", 10523, Breite, "Wählen Sie hier die Referenzliste aus, die bearbeitet werden soll.")
        AddSpaltenBeschriftung(RibbonGroup, "Biotopliste", 10524, Breite, "Wählen Sie hier die Biotopliste aus, die bearbeitet werden soll.")
        AddSpaltenBeschriftung(RibbonGroup, "Benutzer-Referenzen", 10525, Breite, "Wählen Sie hier die Benutzer-Referenzliste aus, die bearbeitet werden soll.")

        ' The combos are kept in members so the selected reference, biotope and user-reference
        ' lists can be read or filled elsewhere. Each combo is 220 wide and uses IDs 10504 to
        ' 10506.
        Referenzpflege_ListenauswahlCombo = _Ribbon.AddComboBoxEx(RibbonGroup, "", 10504, 0, eIcons32.Liste, 220, "", "", BarItemVisibility.Always, True)
        Referenzpflege_BiotopauswahlCombo = _Ribbon.AddComboBoxEx(RibbonGroup, "", 10505, 0, eIcons32.Liste, 220, "", "", BarItemVisibility.Always, True)
        Referenzpflege_UserRefAuswahlCombo = _Ribbon.AddComboBoxEx(RibbonGroup, "", 10506, 0, eIcons32.Liste, 220, "", "", BarItemVisibility.Always, True)

        ' Each combo has an empty caption, so its tooltip repeats the title and help text of the
        ' caption beside it.
        _Ribbon.AddToolTip(Referenzpflege_ListenauswahlCombo, "Referenzliste", 0, eIcons32.Liste, "Wählen Sie hier die Referenzliste aus, die bearbeitet werden soll.", "", Keys.None)
        _Ribbon.AddToolTip(Referenzpflege_BiotopauswahlCombo, "Biotopliste", 0, eIcons32.Liste, "Wählen Sie hier die Biotopliste aus, die bearbeitet werden soll.", "", Keys.None)
        _Ribbon.AddToolTip(Referenzpflege_UserRefAuswahlCombo, "Benutzer-Referenzen", 0, eIcons32.Liste, "Wählen Sie hier die Benutzer-Referenzliste aus, die bearbeitet werden soll.", "", Keys.None)

    End Sub

    ''' <summary>
    ''' Adds one caption label at the shared width. Near alignment keeps labels of different lengths
    ''' left-aligned inside that width, so their left edges line up.
    ''' </summary>
    Private Sub AddSpaltenBeschriftung(ByRef RibbonGroup As RibbonPageGroup, ByVal Beschriftung As String, ByVal MenuConstants As Integer, ByVal Breite As Integer, ByVal Beschreibung As String)
        Dim Auflistung As BarStaticItem = _Ribbon.AddCaption(RibbonGroup, Beschriftung, MenuConstants, 0, eIcons32.Liste, Breite, Beschreibung, "", Keys.None, "", BarItemVisibility.Always, True)
        Auflistung.TextAlignment = StringAlignment.Near
    End Sub

    ''' <summary>
    ''' Returns the pixel width of the widest string when it is drawn with the DevExpress default
    ''' appearance font, plus 6 pixels of padding. For example, measured widths of 80, 62 and 130
    ''' give 130 + 6 = 136. With no arguments, the loop does not run and the result is 6.
    ''' </summary>
    Private Function BeschriftungsBreite(ByVal ParamArray Beschriftungen As String()) As Integer
        Dim Result As Integer = 0
        Dim Font As Font = AppearanceObject.DefaultFont

        For Each Beschriftung In Beschriftungen
            ' TextRenderer.MeasureText measures with GDI, matching how WinForms text is drawn.
            ' Keeping only the running maximum means the order of the arguments does not matter.
            Result = Math.Max(Result, TextRenderer.MeasureText(Beschriftung, Font).Width)
        Next

        Return Result + 6
    End Function

#End Region

#Region "Artensteckbriefpflege"

    ''' <summary>
    ''' TwoRows plus two captions followed by two combos puts the captions in one column and the
    ''' combos beside them, the same pairing trick as in the list-selection group. The captions use
    ''' a fixed width of 100 instead of a measured one.
    ''' </summary>
    Private Sub Create_Referenzpflege_Artensteckbriefpflege(ByRef RibbonGroup As RibbonPageGroup)

        RibbonGroup.ItemsLayout = RibbonPageGroupItemsLayout.TwoRows

        _Ribbon.AddCaption(RibbonGroup, "Pflege-Gruppe", 10521, 0, eIcons32.PflegeGruppe, 100, "Wählen Sie hier den Importtyp aus, um die Liste der Importe zu filtern.", "", Keys.None, "", BarItemVisibility.Always, True)
        _Ribbon.AddCaption(RibbonGroup, "Bundesland-Details", 10522, 0, eIcons32.PflegeGruppe, 100, "Wählen Sie hier das Importjahr aus, um die Liste der Importe zu filtern.", "", Keys.None, "", BarItemVisibility.Always, True)

        ' The icon argument is left out, so these combos take the helper's default icon. They are
        ' 200 wide and are stored in members for use outside this builder.
        Referenzpflege_ArtenModusauswahlCombo = _Ribbon.AddComboBoxEx(RibbonGroup, "", 10510, 0, , 200, "", "", BarItemVisibility.Always, True)
        Referenzpflege_ArtenDetailsAuswahlCombo = _Ribbon.AddComboBoxEx(RibbonGroup, "", 10511, 0, , 200, "", "", BarItemVisibility.Always, True)

    End Sub

#End Region

#Region "Datenbankstatus"

    ''' <summary>
    ''' Builds the database-status group: a drop button with five reload actions, a publish button,
    ''' and buttons that show published changes and unprocessed species reports.
    ''' </summary>
    Private Sub Create_Referenzpflege_Datenbankstatus(ByRef RibbonGroup As RibbonPageGroup)

        With _Ribbon
            ' The drop button itself passes no Menu_Clicked and no small icon. Only its five menu
            ' entries act.
            Dim Content = .AddBigDropButton(RibbonGroup, "Referenzlisten" & vbNewLine & "aktualisieren", 10507, 0, , eIcons32.Aktualisieren, "Aktualisiert die Referenzlisten.", "Referenzlisten aktualisieren", Keys.None, "U")

            ' The menu entries are added in the order 10573, 10574, 10570, 10571, 10572, so their
            ' IDs do not follow the order in which they are listed.
            .AddDropMenuItem(Content, "Referenzlisten aktualisieren", 10573, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Content, "Alle Referenztabellen neu laden", 10574, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Content, "Alle Artdaten neu laden", 10570, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Content, "Alle Artendetails neu laden", 10571, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Content, "Aktuelle Tabelle neu laden", 10572, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

            .AddBigButton(RibbonGroup, "Änderungen" & vbNewLine & "veröffentlichen", 10508, 0, eIcons16.NONE, eIcons32.Veroeffentlichen, "Veröffentlicht die Änderungen.", "Änderungen veröffentlichen", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked, False)
        End With

        ' A second With block on the same _Ribbon only splits the group visually in the code. The
        ' two buttons still land in the same RibbonGroup after the publish button.
        With _Ribbon
            .AddBigButton(RibbonGroup, "Veröffentlichte" & vbNewLine & "Änderungen", 10512, 0, eIcons16.NONE, eIcons32.Download, "Zeigt die veröffentlichten Änderungen an.", "Veröffentlichte Änderungen", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Unbearbeitete" & vbNewLine & "Artmeldungen", 10513, 0, eIcons16.NONE, eIcons32.Liste, "Zeigt unbearbeitete Artmeldungen an.", "Unbearbeitete Artmeldungen", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
        End With

    End Sub

#End Region

#Region "Artensuche"

    ''' <summary>
    ''' Adds a single drop button whose menu picks the field a species search looks in. The entry
    ''' captions come from the descriptions of clsEnums.eKategorie.
    ''' </summary>
    Private Sub Create_Referenzpflege_Artensuche(ByRef RibbonGroup As RibbonPageGroup)

        With _Ribbon

            Dim Suchen = .AddBigDropButton(RibbonGroup, "Artensuche", 10509, 0, , eIcons32.Suchen, "Sucht eine Art in der Referenz.", "Artensuche (Strg+F)", Keys.None, "F")

            ' The IDs 10530 to 10537 follow the eight categories in the order listed, from Alle
            ' through Klasse.
            .AddDropMenuItem(Suchen, clsEnums.GetEnumDescription(clsEnums.eKategorie.Alle), 10530, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Suchen, clsEnums.GetEnumDescription(clsEnums.eKategorie.Wissenschaftl_Name), 10531, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Suchen, clsEnums.GetEnumDescription(clsEnums.eKategorie.Deutsch), 10532, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Suchen, clsEnums.GetEnumDescription(clsEnums.eKategorie.Nummer), 10533, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Suchen, clsEnums.GetEnumDescription(clsEnums.eKategorie.GruppeOderUeberFamilie), 10534, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Suchen, clsEnums.GetEnumDescription(clsEnums.eKategorie.Familie), 10535, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Suchen, clsEnums.GetEnumDescription(clsEnums.eKategorie.Ordnung), 10536, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            .AddDropMenuItem(Suchen, clsEnums.GetEnumDescription(clsEnums.eKategorie.Klasse), 10537, 0, eIcons16.NONE, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

        End With

    End Sub

#End Region

#Region "Bearbeitung"

    ''' <summary>
    ''' Adds the editing buttons for adding a species, adding a comment and importing from a
    ''' database. The species button's ID, 10560, lies outside the 105xx range that the other two
    ''' share.
    ''' </summary>
    Private Sub Create_Referenzpflege_Bearbeitung(ByRef RibbonGroup As RibbonPageGroup)

        With _Ribbon
            .AddBigButton(RibbonGroup, "Art" & vbNewLine & "hinzufügen", 10560, 0, eIcons16.NONE, eIcons32.ArtHinzufuegen, "Fügt eine neue Art hinzu.", "Art hinzufügen", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Kommentar" & vbNewLine & "hinzufügen", 10519, 0, eIcons16.NONE, eIcons32.Kommentar_Add, "Fügt einen Kommentar hinzu.", "Kommentar hinzufügen", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Datenbank" & vbNewLine & "importieren", 10514, 0, eIcons16.NONE, eIcons32.DatenbankImportieren, "Importiert Daten aus einer Datenbank.", "Datenbank importieren", Keys.None, "I", BarItemVisibility.Always, True, Menu_Clicked, False)
        End With

    End Sub

#End Region

#Region "Artensteckbrief"

    ''' <summary>
    ''' Adds the buttons that show a species profile and copy its address. Both go through
    ''' Menu_Clicked like the other buttons, with IDs 10575 and 10576.
    ''' </summary>
    Private Sub Create_Referenzpflege_Artensteckbrief(ByRef RibbonGroup As RibbonPageGroup)

        With _Ribbon
            .AddBigButton(RibbonGroup, "Artensteckbrief" & vbNewLine & "anzeigen", 10575, 0, eIcons16.NONE, eIcons32.Artensteckbrief, "Zeigt den Artensteckbrief an.", "Artensteckbrief anzeigen", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
            .AddBigButton(RibbonGroup, "Adresse" & vbNewLine & "kopieren", 10576, 0, eIcons16.NONE, eIcons32.AdresseKopieren, "Kopiert die Artensteckbrief-Adresse.", "Adresse kopieren", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
        End With

    End Sub

#End Region

#End Region

End Class
