' Module ids of the navigation bar and the keys of its context menus.
Namespace Global.NORNERIO.MultiBaseCS.UserControls

    Public NotInheritable Class ShortcutBar

        Private Sub New()
        End Sub

        ' One member per module page; the navigation bar builds one group per member (Name = the number), so
        ' there are no alias members. Values are stored (NavBarListe keeps the target module in the registry) and
        ' must stay as they are: Browser = 0 is the start page (the browser, also Select_Modul(0) and the 0 of
        ' frmRibbon.32 Menu_Get_Modul); a module menu tag is 16000 + value, so the others lie between 1 and 999;
        ' -1 (no member) means "no group active".
        Public Enum eModule As Integer
            Browser = 0
            Explorer = 2
            EingabeRapidfeuer = 3
            Gruppenansicht = 4
            Datensaetze_Kategorien = 5
            Karte = 6
            WebTileKarte = 7
            BatBase = 8
            BirdBase = 9
            Stammdaten = 10
            OrteUndGebiete = 11
            FFHMonitoring = 12
            Erweiterungen = 13
            Etikettendruck = 14
            Auswertungen = 15
            MonitoringWolf = 16
            Fischkataster = 17
            Referenzlistenpflege = 18
            RaeumlicheEinheiten = 19
            BilderUndDokumente = 20
            Briefe = 21
            Importe = 22
            ImportBewegungsdaten = 23
            Kartenexport = 24
            Korrekturliste = 25
            Fortschritt = 26
            Abfragegenerator = 27
            Regionen = 29
            Verteiler = 30
            Leerbeginn = 31
            Achsen = 32
            Barchart = 33
            Berichte = 34
            Einfuegen = 35
            Eigenschaften = 36
            Einstellungen = 37
            Exporte = 38
            Kartierungen = 39
            KartenNavigationsumsetzung = 40
            Metadaten = 41
            Papierkorb = 42
            Spezial_Struktur = 43
            Statistiken = 44
            Suche = 45
            Test = 46
            Tierkartei = 47
            Uebersicht = 48
            MapResult = 49
            Wizard = 50
            VerwaltungsFlaechen = 51
            clsArtenmodul_Webseite = 52
            FundpunkteKarte = 53
            Druck = 54
            Fehler = 55
            PrintRing = 56
            Zeitreihen = 57
        End Enum

        ' Context menus the navigation bar asks the ribbon to open; the values equal those of
        ' NavBar.eShortcutBarContextMenu (src/DevEx/NavBar.vb), which is converted to this enum by number.
        Public Enum eShortcutBarContextMenu As Integer
            Stammdaten = 1
            BatBaseAktionenBeringung = 2
            BatBaseAktionenWiederfund = 3
            MonitoringWolfNeueBeobachtung = 4
        End Enum

    End Class

End Namespace
