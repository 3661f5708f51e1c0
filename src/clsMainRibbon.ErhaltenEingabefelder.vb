' Builds ribbon controls for entering observations: a drop-down that lists input fields whose
' contents stay set when a new observation is created, and buttons that act on the current
' observation. Every item sends its clicks to the shared Menu_Clicked handler, and each item gets
' its own numeric ID when it is created. The drop-down is built once into the shared field
' _DropButtonErhaltenEingabefelder. The RibbonGroupAdd methods then register an existing drop
' button with the ribbon control and link it into a group with a key tip.
' Create_ErhaltenEingabefelder therefore has to run before RibbonGroupAddErhaltenEingabefelder.
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Partial Public Class clsMainRibbon


    ''' <summary>
    ''' Creates the drop button and its 24 menu entries only on the first call, and RibbonGroup is
    ''' used only then. Later calls leave the existing button and entries untouched, so the menu is
    ''' never filled twice even if this runs again.
    ''' </summary>
    Private Sub Create_ErhaltenEingabefelder(ByRef RibbonGroup As RibbonPageGroup)
        If _DropButtonErhaltenEingabefelder Is Nothing Then
            ' Button ID 2231 with key tip E and the settings icons in both sizes. The caption
            ' literal contains a line break, so the label spans two lines.
            _DropButtonErhaltenEingabefelder = _Ribbon.AddBigDropButton(RibbonGroup, "Erhalten von
Eingabefeldern", 2231, 0, eIcons16.Icons16_Einstellungen, eIcons32.Icons32_Einstellungen, "Legt die Eingabefelder fest, deren Inhalt bei der Anlage von neuen Beobachtungen erhalten bleibt.", "Erhalten von Eingabefeldern", Keys.None, "E", BarItemVisibility.Always, True, Nothing, False)

            ' Each of the 24 IDs from 30800 to 30823 is used exactly once in this block, but not
            ' in menu order. For example, Ortsinformationen is 30803 yet comes after Herkunft at
            ' 30807. A new entry needs an ID that is not yet taken here.
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Daten der aktuellen Beobachtung verwenden", 30823, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            ' This entry differs from all the others only in its twelfth argument, which is True
            ' here and False for every other entry.
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Datum bzw. Monat/Jahr", 30802, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Beobachter", 30800, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Bestimmer", 30801, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Weitere Beobachter", 30804, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Sammlung", 30805, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Quelle", 30806, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Herkunft", 30807, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

            ' The location-related entries are kept together, although their IDs jump from 30803
            ' to 30819–30821.
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Ortsinformationen", 30803, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Ortsbezeichnung", 30819, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Region", 30820, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Biotop", 30821, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Art", 30808, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Nachweistyp", 30809, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Verhalten", 30810, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Reproduktion", 30811, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Quartiertyp", 30822, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Substrat", 30815, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Substratzustand", 30816, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Trägerbaum", 30817, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Deckungsgrad", 30818, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Anzahl", 30812, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Einheit", 30813, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            ' Bemerkung is the last entry. Every entry shares the same empty tooltip, no shortcut
            ' and the same Menu_Clicked handler.
            _Ribbon.AddDropMenuItem(_DropButtonErhaltenEingabefelder, "Bemerkung", 30814, 0, eIcons16.Icons16_None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        End If
    End Sub

    ''' <summary>
    ''' Adds the existing Modulauswahl button to the ribbon control's item collection before linking
    ''' it into the group. In DevExpress a group shows an item through a link to an item that the
    ''' control holds. The key tip M is set on the link.
    ''' </summary>
    Private Sub RibbonGroupAddModulauswahl(ByRef RibbonGroup As RibbonPageGroup)
        _RibbonControl.Items.Add(_DropButtonModulauswahl)
        Dim DropButtonLink = RibbonGroup.ItemLinks.Add(_DropButtonModulauswahl)
        DropButtonLink.KeyTip = "M" ' = direkt.
    End Sub
    ''' <summary>
    ''' Uses the same pattern as the Modulauswahl method, for the Bundesland button with key tip B.
    ''' </summary>
    Private Sub RibbonGroupAddBundesland(ByRef RibbonGroup As RibbonPageGroup)
        _RibbonControl.Items.Add(_DropButtonBundesland)
        Dim DropButtonLink = RibbonGroup.ItemLinks.Add(_DropButtonBundesland)
        DropButtonLink.KeyTip = "B" ' = direkt.
    End Sub

    ''' <summary>
    ''' Links the button created in Create_ErhaltenEingabefelder, so that method has to have set the
    ''' field first. Key tip E matches the one given at creation.
    ''' </summary>
    Private Sub RibbonGroupAddErhaltenEingabefelder(ByRef RibbonGroup As RibbonPageGroup)
        _RibbonControl.Items.Add(_DropButtonErhaltenEingabefelder)
        Dim DropButtonLink = RibbonGroup.ItemLinks.Add(_DropButtonErhaltenEingabefelder)
        DropButtonLink.KeyTip = "E" ' = direkt.
    End Sub

    ''' <summary>
    ''' Adds five buttons with IDs 2203 to 2206 and 2227, all routed to Menu_Clicked. Unlike the
    ''' drop-down, this method has no guard, so each call adds another set of buttons to the given
    ''' group.
    ''' </summary>
    Private Sub Create_Eingabe_Aktionen(ByRef RibbonGroup As RibbonPageGroup)

        ' Ctrl+D is bound through the Keys argument, and the tooltip title repeats it in text.
        ' Both have to change together, as with Ctrl+Z on the undo button below.
        _Ribbon.AddBigButton(RibbonGroup, "Beobachtung
duplizieren", 2203, 0, eIcons16.Icons16_None, eIcons32.Icons32_DoppeltesRechteck, "Dupliziert die aktuelle Beobachtung.", "Beobachtung duplizieren (Strg+D)", Keys.Control Or Keys.D, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The undo button uses key tip U, not a letter from its German caption.
        _Ribbon.AddSmallButton(RibbonGroup, "Rückgängig", 2204, 0, eIcons16.Icons16_BlauerBogen, eIcons32.Icons32_BlauesRechteck, "Die letzten Änderungen zurücksetzen.", "Rückgängig (Strg+Z)", Keys.Control Or Keys.Z, "U", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The refresh, delete and change-category buttons have no shortcut, only the key tips A, L
        ' and K.
        _Ribbon.AddSmallButton(RibbonGroup, "Aktualisieren", 2206, 0, eIcons16.Icons16_BlauesRefreshSymbol, eIcons32.Icons32_BlauesRechteck, "Die Eingabe aktualisieren, Auswahllisten neu laden.", "Ansicht aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Löschen", 2205, 0, eIcons16.Icons16_RoterPapierkorb, eIcons32.Icons32_Lupenglas, "Die aktuelle Beobachtung in den Papierkorb verschieben.", "Beobachtung löschen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Like the duplicate button, the caption breaks across two lines and uses only a large
        ' icon.
        _Ribbon.AddBigButton(RibbonGroup, "Kategorie
ändern", 2227, 0, eIcons16.Icons16_None, eIcons32.Icons32_BlauesQuadratMitPfeil, "Ändert die Kategorie der aktuellen Beobachtung.", "Kategorie ändern", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

End Class
