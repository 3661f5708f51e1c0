Imports System.Data.Common
Imports NORNERIO.Standard
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.GIS.Core
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Partial Public Class clsMainRibbon

    ''' <summary>
    ''' Builds the filter group. Entries appear in the order they are added, so moving a call
    ''' moves the entry in the ribbon or menu.
    ''' </summary>
    Private Sub Create_Liste_Filterfunktionen(ByRef RibbonGroup As RibbonPageGroup)
        ' The first three big buttons share one 16-pixel icon and differ only in caption, number,
        ' 32-pixel icon, tooltip and shortcut letter. Only the general Filter-Assistent gets a
        ' shortcut ("A"); the BatBase and BirdBase variants pass an empty string. vbNewLine splits
        ' each caption over two lines.
        _Ribbon.AddBigButton(RibbonGroup, "Filter-" & vbNewLine & "Assistent", 5128, 0, eIcons16.filtern_16x16_Kreis, eIcons32.filtern2_32x32, "Öffnet den Filter-Assistenten.", "Filter-Assistent", 0, "A", 0, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Filter-Assistent" & vbNewLine & "BatBase", 5174, 0, eIcons16.filtern_16x16_Kreis, eIcons32.fltrnrfldr_32x32, "Öffnet den BatBase Filter-Assistenten.", "BatBase Filter-Assistent", 0, "", 0, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Filter-Assistent" & vbNewLine & "BirdBase", 5175, 0, eIcons16.filtern_16x16_Kreis, eIcons32.birdbase8, "Öffnet den BirdBase Filter-Assistenten.", "BirdBase Filter-Assistent", 0, "", 0, True, Menu_Clicked)
        ' The spatial filter is added only in editions above Watch.
        If cAppType > eAppType.Watch Then
            ' The test is a plain greater-than on the enum, so Watch itself fails it and every
            ' edition whose value is greater than Watch passes. This button carries the shortcut
            ' "R", so that letter only exists outside Watch.
            _Ribbon.AddBigButton(RibbonGroup, "Räumlicher" & vbNewLine & "Filter", 5129, 0, eIcons16.Pentagon16gelb, eIcons32.gis_32x32, "Räumlicher Filter nach einem oder mehreren Elementen.", "Räumliche Filter", 0, "R", 0, True, Menu_Clicked)
        End If
        ' The drop button itself gets no click handler. Only the menu entries added to it
        ' report to Menu_Clicked.
        Dim Button As BarButtonItem = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Spezielle" & vbNewLine & "Filter", 5122, 0, eIcons16.filtern_16x16_Dreieck, 0, "Assistentgestützte Filterfunktionen.", "Spezielle Filter", 0, "P", 0, True)
        ' Every entry is attached through the Button variable, so these calls must come after the
        ' AddSmallDropDownButton call that assigns it. All of them hand over the same
        ' Menu_Clicked, so within these calls the number and caption are what set one entry apart
        ' from another.
        _Ribbon.AddDropMenuItem(Button, "Nach Art", 5132, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Artengruppe", 5133, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        ' This entry passes True in the third Boolean position, where the two entries before it
        ' pass False. The same True appears on the Kategorie, Duplikatsuche, Exportmarkierung,
        ' Lesezeichen and Ersteller entries.
        _Ribbon.AddDropMenuItem(Button, "Nach Rote Liste (Bundesland)", 5134, 0, 0, "", 0, "", 0, True, False, True, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Rote Liste (Deutschland)", 5173, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Natura 2000 (FFH-Status)", 5135, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach BNatSchG", 5150, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Kategorie", 5136, 0, 0, "", 0, "", 0, True, False, True, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Zusatzfeldern", 5152, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        ' This gated entry sits mid-menu. In Watch it is simply not added, and the entries
        ' before and after it become neighbours.
        If cAppType > eAppType.Watch Then
            _Ribbon.AddDropMenuItem(Button, "Nach Datenbankherkunft", 5153, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        End If

        ' Erweiterung follows directly after Zusatzfeldern in Watch, and after Datenbankherkunft
        ' in the other editions.
        _Ribbon.AddDropMenuItem(Button, "Nach Erweiterung", 5154, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Korrekturtyp", 5178, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Korrektureintrag", 519901, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)

        ' Both duplicate entries are gated together, so Watch gets neither of them.
        If cAppType > eAppType.Watch Then
            ' Duplikatsuche is one of the few entries with its own 16-pixel icon and the True
            ' flag. In Watch, Nach Exportmarkierung becomes the next entry after Nach
            ' Korrektureintrag that passes True.
            _Ribbon.AddDropMenuItem(Button, "Duplikatsuche", 5124, 0, eIcons16.finden2_16x16, "", 0, "", 0, True, False, True, 0, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Button, "Duplikate anzeigen", 5172, 0, eIcons16.findenDoppel_16x16, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        End If
        ' The export, filter-marking and bookmark entries come in pairs: a "Nach …" entry followed
        ' by its reset or remove entry. Only the first entry of the export pair and of the
        ' bookmark pair passes True in the third Boolean position.
        _Ribbon.AddDropMenuItem(Button, "Nach Exportmarkierung", 5157, 0, 0, "", 0, "", 0, True, False, True, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Exportmarkierung zurücksetzen", 5158, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Filtermarkierung", 5159, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Filtermarkierung zurücksetzen", 5160, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        ' The bookmark pair uses two icons of one family, a circle version for filtering and a
        ' cross version for removing all bookmarks.
        _Ribbon.AddDropMenuItem(Button, "Nach Lesezeichen", 5116, 0, eIcons16.lesezeichenfilter_16x16_Kreis, "", 0, "", 0, True, False, True, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Alle Lesezeichen entfernen", 5117, 0, eIcons16.lesezeichenfilter_16x16_Kreuz, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        ' Ersteller and Besitzer share the same useFilter icon and are told apart only by caption
        ' and number.
        _Ribbon.AddDropMenuItem(Button, "Nach Ersteller", 5196, 0, eIcons16.useFilter_16x16, "", 0, "", 0, True, False, True, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Nach Besitzer", 5137, 0, eIcons16.useFilter_16x16, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Meine letzten Beobachtungen", 5193, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Datensätze mit Mediendaten", 5176, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        ' Only the date-range entry among the closing entries has an icon. The entries around it
        ' pass 0 for the icon.
        _Ribbon.AddDropMenuItem(Button, "Nach Datumsbereich", 5198, 0, eIcons16.filterdaterange, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Druckpflichtige Beobachtungen", 5191, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Button, "Wiedervorlage", 5190, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        ' This small button repeats the caption and circle icon of the "Nach Lesezeichen" drop
        ' entry but has its own number and a 32-pixel icon, so the two are separate items. Its
        ' shortcut "Z" is the same letter that Create_Liste_Einstellungen gives the
        ' Zeilenbegrenzung button.
        _Ribbon.AddSmallButton(RibbonGroup, "Nach" & vbNewLine & "Lesezeichen", 5125, 0, eIcons16.lesezeichenfilter_16x16_Kreis, eIcons32.lesezeichen_32x32, "Filtert die Liste nach Beobachtungen mit gesetztem Lesezeichen.", "Nach Lesezeichen", 0, "Z", 0, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Papierkorb", 5161, 0, eIcons16.papierkorb_16x16_kreis, eIcons32.papierkorb_32x32, "Zeigt die Beobachtungen im Papierkorb an.", "Papierkorb", 0, "T", 0, True, Menu_Clicked)
        ' Added last, so Filter entfernen is the final item of the group, after the Papierkorb
        ' button.
        _Ribbon.AddBigButton(RibbonGroup, "Filter" & vbNewLine & "entfernen", 5120, 0, eIcons16.filtern_16x16_Kreuz, eIcons32.filtern_32x32, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", 0, "E", 0, True, Menu_Clicked)
    End Sub

    ''' <summary>
    ''' Builds the visibility limits for internal, faulty and protected records and the switch
    ''' for the user SQL filter.
    ''' </summary>
    Private Sub Create_Liste_Einschraenkungen(ByRef RibbonGroup As RibbonPageGroup)
        ' The group is made visible unconditionally, and none of its buttons depend on
        ' cAppType.
        RibbonGroup.Visible = True
        ' The three small buttons and the big SQL button all pass an empty shortcut string, so
        ' nothing in this group has a shortcut letter.
        _Ribbon.AddSmallButton(RibbonGroup, "Keine internen" & vbNewLine & "Daten", 5147, 0, eIcons16.interndaten_16x16, eIcons32.interndaten_32x32, "Interne Datensätze werden nicht angezeigt.", "Keine internen Daten", 0, "", 0, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Keine fehlerhaften" & vbNewLine & "Daten", 5148, 0, eIcons16.fehlerhaft_16x16, eIcons32.fehlerhaft_32x32, "Fehlerhafte Datensätze werden nicht angezeigt.", "Keine fehlerhaften Daten", 0, "", 0, True, Menu_Clicked)
        ' Unlike the two buttons before it, which hide internal or faulty records, this one is
        ' worded as showing only protected records.
        _Ribbon.AddSmallButton(RibbonGroup, "Nur geschützte" & vbNewLine & "Daten", 5149, 0, eIcons16.schutz_16x16_kreis, eIcons32.schutz_32x32, "Nur geschützte Datensätze werden angezeigt.", "Nur geschützte Daten", 0, "", 0, True, Menu_Clicked)
        ' The only big button in this group. Because it is added after the three small ones, it
        ' follows them in the group.
        _Ribbon.AddBigButton(RibbonGroup, "Benutzer-SQL" & vbNewLine & "deaktivieren", 5146, 0, eIcons16.useFilterKreuz_16x16, eIcons32.useFilterKreuz_32x32, "Deaktiviert den Benutzer-SQL-Filter.", "Benutzer-SQL deaktivieren", 0, "", 0, True, Menu_Clicked)
    End Sub

    ''' <summary>
    ''' Only creates the row-limit drop button and keeps it in Liste_MaxListDropButton, so other
    ''' code can reach it after this method returns. Calling the method again would create a new
    ''' button and overwrite that reference. The 32-pixel icon is the list_100 image, which matches
    ''' the "100" in the caption.
    ''' </summary>
    Private Sub Create_Liste_Einstellungen(ByRef RibbonGroup As RibbonPageGroup)
        ' The caption starts at "100". This method adds no drop entries to the button and
        ' passes no handler.
        Liste_MaxListDropButton = _Ribbon.AddBigDropButton(RibbonGroup, "Zeilenbegrenzung" & vbNewLine & "100", 5010, 0, eIcons16.number_16x16, eIcons32.list_100_32x32, "Begrenzt die Anzahl der in der Liste angezeigten Beobachtungen.", "Zeilenbegrenzung", 0, "Z", 0, True)
    End Sub

    ''' <summary>
    ''' Assigns Karte_Kartenauswahl first and then adds every entry through that field, so the
    ''' assignment must stay ahead of the AddDropMenuItem calls. It passes 0 for the button's
    ''' 16-pixel icon.
    ''' </summary>
    Private Sub Create_Karte_Kartenauswahl(ByRef RibbonGroup As RibbonPageGroup)
        ' Public like Liste_MaxListDropButton. The button itself gets no click handler; only
        ' its entries use Menu_Clicked.
        Karte_Kartenauswahl = _Ribbon.AddBigDropButton(RibbonGroup, "Kartenauswahl", 5760, 0, 0, eIcons32.karteauswahl_32x32, "Wählt die angezeigte Karte aus.", "Kartenauswahl", 0, "K", 0, True)

        ' The coloured and grey state maps differ only in caption and number. Neither passes the
        ' True flag that the TK25 raster entry passes.
        _Ribbon.AddDropMenuItem(Karte_Kartenauswahl, "Bundeslandkarte (farbig)", 5761, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Karte_Kartenauswahl, "Bundeslandkarte (grau)", 5762, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Karte_Kartenauswahl, "Bundeslandkarte Raster TK25", 5763, 0, 0, "", 0, "", 0, True, False, True, 0, Menu_Clicked)
        ' Each single-line If gates one entry on its own. In Watch the menu ends with the TK25
        ' raster entry.
        If cAppType > eAppType.Watch Then _Ribbon.AddDropMenuItem(Karte_Kartenauswahl, "Bundeslandkarte Raster LAEA", 5764, 0, 0, "", 0, "", 0, True, False, False, 0, Menu_Clicked)
        ' Karte hinzufügen is gated by its own If, but with the same condition as the LAEA entry,
        ' so in each edition either both are added or neither is. It is the only map entry with an
        ' icon, and it passes True in the third Boolean position like the TK25 entry.
        If cAppType > eAppType.Watch Then _Ribbon.AddDropMenuItem(Karte_Kartenauswahl, "Karte hinzufügen", 5765, 0, eIcons16.add_LayerMapGIs, "", 0, "", 0, True, False, True, 0, Menu_Clicked)
    End Sub

End Class
