' Builds the main window's status bar and two explorer ribbon groups, and defines the ribbon tab
' numbers. CreateStatusBar creates twelve static items, registers them with the ribbon control and
' then links them into the passed status bar. Three of those items send double clicks through
' StatusBarEx_DoubleClick, which re-raises them as StatusBar_DoubleClick so outside code needs
' only one subscription. The two explorer routines add buttons through the _Ribbon helper. Every
' button is wired to Menu_Clicked and has its own number, so that handler can tell them apart.
' eRibbonTabs numbers the tabs and carries their display text in Description attributes.
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.UserControls.DevEx

Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components.Forms.DevEx
Imports NORNERIO.MultiBaseCS.UserControls

Partial Public Class clsMainRibbon

#Region "Deklarationen private"
#End Region

    ''' <summary>Erzeugung der einzelnen Statusbar-Items</summary>
    Public Sub CreateStatusBar(ByRef RibbonStatusBar As RibbonStatusBar)
        ' Einfügen der verschiedenen Items in die unabhängige Liste
        StatusBar_StatusImage = New BarStaticItem() With {
            .Caption = "",
            .Id = 1,
            .Alignment = BarItemLinkAlignment.Left,
            .Width = 20,
            .AutoSize = BarStaticItemSize.None,
            .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
            }

        ' Sized to its content but never narrower than 100 pixels, unlike the fixed-width image
        ' slot before it, so longer status texts widen the item.
        StatusBar_BrowserStatus = New BarStaticItem() With {
            .Caption = "",
            .Id = 2,
            .Alignment = BarItemLinkAlignment.Left,
            .MinWidth = 100,
            .MaxWidth = 0,
            .AutoSize = BarStaticItemSize.Content,
            .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
            }

        ' AutoSize None keeps this item at a fixed 150 pixels, so a long DBMS caption does not
        ' push the items after it.
        StatusBar_DBMS = New BarStaticItem() With {
            .Caption = "",
            .Id = 3,
            .Alignment = BarItemLinkAlignment.Left,
            .MinWidth = 150,
            .AutoSize = BarStaticItemSize.None,
            .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
            }
        ' The tooltip is built separately because SuperTip takes a SuperToolTip object, not plain
        ' text.
        Dim oSuperTip As New DevExpress.Utils.SuperToolTip()
        oSuperTip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "Datenbankmanagementsystem"})
        StatusBar_DBMS.SuperTip = oSuperTip

        ' Fixed at 180 pixels so that changing row counts do not make the neighbouring items jump.
        StatusBar_RowNums_Bundesland = New BarStaticItem() With {
            .Caption = "",
            .Id = 4,
            .Alignment = BarItemLinkAlignment.Left,
            .MinWidth = 180,
            .AutoSize = BarStaticItemSize.None,
            .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
            }
        ' This handler is shared with the user account and system error items; listeners tell the
        ' source apart by the event arguments.
        AddHandler StatusBar_RowNums_Bundesland.ItemDoubleClick, AddressOf StatusBarEx_DoubleClick

        ' Created fifth but registered and linked after UserGroup; its place in the bar follows
        ' the link order further down, not this creation order.
        StatusBar_FilterMode = New BarStaticItem() With {
            .Caption = "",
            .Id = 5,
            .Alignment = BarItemLinkAlignment.Left,
            .MinWidth = 300,
            .AutoSize = BarStaticItemSize.Content,
            .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
            }

        ' Only this item uses Alignment Default instead of an explicit Left or Right.
        StatusBar_Connection = New BarStaticItem() With {
           .Caption = "",
           .Id = 6,
           .Alignment = BarItemLinkAlignment.Default,
           .MinWidth = 300,
           .AutoSize = BarStaticItemSize.Content,
           .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
           }
        ' A new tooltip object is needed for each item. Reusing the previous instance would make
        ' all items share one object, and every item would show the last text added.
        oSuperTip = New DevExpress.Utils.SuperToolTip()
        oSuperTip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "Datenbankverbindung"})
        StatusBar_Connection.SuperTip = oSuperTip

        ' The items from here on are right-aligned, so they gather at the right edge of the bar
        ' and not after the left-hand group.
        StatusBar_Server_Time = New BarStaticItem() With {
           .Caption = "",
           .Id = 7,
           .Alignment = BarItemLinkAlignment.Right,
            .MinWidth = 250,
           .AutoSize = BarStaticItemSize.Content,
           .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
           }
        oSuperTip = New DevExpress.Utils.SuperToolTip()
        oSuperTip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "Server-Antwortzeit"})
        StatusBar_Server_Time.SuperTip = oSuperTip

        ' Same layout as the response time item: right-aligned, content-sized and at least 250
        ' pixels wide.
        StatusBar_EditionVersion = New BarStaticItem() With {
           .Caption = "",
           .Id = 8,
           .Alignment = BarItemLinkAlignment.Right,
            .MinWidth = 250,
           .AutoSize = BarStaticItemSize.Content,
           .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
           }
        oSuperTip = New DevExpress.Utils.SuperToolTip()
        oSuperTip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "MultiBaseCS Edition und Version"})
        StatusBar_EditionVersion.SuperTip = oSuperTip

        StatusBar_UserGroup = New BarStaticItem() With {
           .Caption = "",
           .Id = 9,
           .Alignment = BarItemLinkAlignment.Right,
            .MinWidth = 100,
           .AutoSize = BarStaticItemSize.Content,
           .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
           }
        oSuperTip = New DevExpress.Utils.SuperToolTip()
        oSuperTip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "Benutzergruppe"})
        StatusBar_UserGroup.SuperTip = oSuperTip

        ' 25 pixels with no autosize leaves room for an icon only, which fits the empty caption.
        StatusBar_LicenseImage = New BarStaticItem() With {
           .Caption = "",
           .Id = 10,
           .Alignment = BarItemLinkAlignment.Right,
           .Width = 25,
           .AutoSize = BarStaticItemSize.None,
           .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
           }

        ' Its Id is 12 while the system error item created after it uses 11. Ids only need to be
        ' distinct, not in creation order.
        StatusBar_UserAccount = New BarStaticItem() With {
           .Caption = "",
           .Id = 12,
           .Alignment = BarItemLinkAlignment.Right,
           .Width = 25,
           .AutoSize = BarStaticItemSize.None,
           .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default
           }
        AddHandler StatusBar_UserAccount.ItemDoubleClick, AddressOf StatusBarEx_DoubleClick
        ' The coloured and the grey version of the same person icon are loaded once here and kept
        ' in fields, so the user account item can switch between them without fetching the
        ' resource again.
        _BildUserAccountAn = _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Person)
        _BildUserAccountAus = _Res.GetImageGray(NORNERIO.Standard.RessourcenFiles.eIcons16.Person)

        ' TextAlignment Near starts any caption at the left edge of this narrow 25-pixel slot.
        StatusBar_SystemErrors = New BarStaticItem() With {
           .Caption = "",
           .Id = 11,
           .Alignment = BarItemLinkAlignment.Right,
           .Width = 25,
           .AutoSize = BarStaticItemSize.None,
           .Border = DevExpress.XtraEditors.Controls.BorderStyles.Default,
           .TextAlignment = StringAlignment.Near
           }
        AddHandler StatusBar_SystemErrors.ItemDoubleClick, AddressOf StatusBarEx_DoubleClick

        ' AccessibleNames eintragen, die dann als Texte angezeigt werden
        StatusBar_StatusImage.AccessibleName = "Status"
        StatusBar_BrowserStatus.AccessibleName = "Modulstatus"
        StatusBar_DBMS.AccessibleName = "Datenbankmanagementsystem"
        StatusBar_RowNums_Bundesland.AccessibleName = "Datensätze"
        StatusBar_FilterMode.AccessibleName = "Filter"
        StatusBar_Connection.AccessibleName = "Datenbankverbindung"
        StatusBar_Server_Time.AccessibleName = "Server-Antwortzeit"
        StatusBar_EditionVersion.AccessibleName = "Edition und Version"
        StatusBar_UserGroup.AccessibleName = "Benutzergruppe"
        StatusBar_LicenseImage.AccessibleName = "Lizenz"
        StatusBar_UserAccount.AccessibleName = "Benutzerkonto"
        StatusBar_SystemErrors.AccessibleName = "Systemfehler"

        ' Die Items in die Items-Liste aufnehmen
        _RibbonControl.Items.AddRange({
            StatusBar_StatusImage,
            StatusBar_BrowserStatus,
            StatusBar_DBMS,
            StatusBar_RowNums_Bundesland,
            StatusBar_Connection,
            StatusBar_Server_Time,
            StatusBar_UserGroup,
            StatusBar_FilterMode,
            StatusBar_EditionVersion,
            StatusBar_LicenseImage,
            StatusBar_UserAccount,
            StatusBar_SystemErrors
        })

        ' Die Items tatsächlich in die Statusleiste aufnehmen
        RibbonStatusBar.ItemLinks.Add(StatusBar_StatusImage)
        ' The order of these ItemLinks.Add calls, not the order of creation above, sets the order
        ' of the links. Items must already be in the ribbon control's Items collection before they
        ' are linked here.
        RibbonStatusBar.ItemLinks.Add(StatusBar_BrowserStatus)
        RibbonStatusBar.ItemLinks.Add(StatusBar_DBMS)
        RibbonStatusBar.ItemLinks.Add(StatusBar_RowNums_Bundesland)
        RibbonStatusBar.ItemLinks.Add(StatusBar_Connection)
        RibbonStatusBar.ItemLinks.Add(StatusBar_Server_Time)
        RibbonStatusBar.ItemLinks.Add(StatusBar_UserGroup)
        RibbonStatusBar.ItemLinks.Add(StatusBar_FilterMode)
        RibbonStatusBar.ItemLinks.Add(StatusBar_EditionVersion)
        RibbonStatusBar.ItemLinks.Add(StatusBar_LicenseImage)
        RibbonStatusBar.ItemLinks.Add(StatusBar_UserAccount)
        RibbonStatusBar.ItemLinks.Add(StatusBar_SystemErrors)

    End Sub

    ''' <summary>
    ''' This signature matches DevExpress item click events, so the arguments of ItemDoubleClick can
    ''' be passed on unchanged.
    ''' </summary>
    Public Delegate Sub StatusBar_DoubleClickEventHandler _
        (ByVal sender As Object, ByVal e As ItemClickEventArgs)

    ''' <summary>
    ''' Same shape as the status bar delegate, so ribbon button clicks and status bar double clicks
    ''' can share handler code.
    ''' </summary>
    Public Delegate Sub RibbonMenuClickHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs)

    ''' <summary>
    ''' Forwards sender and arguments unchanged; e.Item identifies which of the three status items
    ''' was double-clicked.
    ''' </summary>
    Private Sub StatusBarEx_DoubleClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        RaiseEvent StatusBar_DoubleClick(sender, e)
    End Sub

    ''' <summary>
    ''' Adds four large buttons, then three small ones, numbered 3501 to 3507. The numbers do not
    ''' follow the order on screen: Desktop is 3501 and Downloads 3502. All of them report to
    ''' Menu_Clicked, so each number must stay unique. Only the Desktop call passes True as its last
    ''' argument.
    ''' </summary>
    Private Sub Create_Explorer_Navigation(ByRef RibbonGroup As RibbonPageGroup)
        With _Ribbon
            .AddBigButton(RibbonGroup, "Zurück", 3503, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.ExplorerBack,
                NORNERIO.Standard.RessourcenFiles.eIcons32.ExplorerBack,
                 "Zeigt den zuvor angezeigten Ordner an.",
                 "Zurück", Nothing, "Z",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)

            .AddBigButton(RibbonGroup, "Vor", 3504, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.ExplorerForward,
                NORNERIO.Standard.RessourcenFiles.eIcons32.ExplorerForward,
                "Zeigt den danach angezeigten Ordner wieder an.",
                "Vor", Nothing, "V",
                DevExpress.XtraBars.BarItemVisibility.Always,
                True, Menu_Clicked, False)

            ' vbNewLine splits the large button's caption over two lines. The plain-text string
            ' further down keeps the name on one line.
            .AddBigButton(RibbonGroup, "Übergeordneter" & vbNewLine & "Ordner", 3505, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.Hoch,
                NORNERIO.Standard.RessourcenFiles.eIcons32.Hoch,
                 "Zeigt den übergeordneten Ordner an.",
                 "Übergeordneter Ordner", Nothing, "U",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)

            .AddBigButton(RibbonGroup, "Aktualisieren", 3506, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.Update,
                NORNERIO.Standard.RessourcenFiles.eIcons32.Update,
                 "Liest Ordnerbaum und Dateiliste neu ein.",
                 "Aktualisieren", Nothing, "A",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)

            .AddSmallButton(RibbonGroup, "Desktop", 3501, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.Desktop,
                NORNERIO.Standard.RessourcenFiles.eIcons32.Desktop,
                 "Navigiert zum Desktop.",
                 "Desktop", Nothing, "D",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, True)

            .AddSmallButton(RibbonGroup, "Dokumente", 3507, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.Dokumente,
                NORNERIO.Standard.RessourcenFiles.eIcons32.Dokumente,
                 "Navigiert zum Ordner «Dokumente».",
                 "Dokumente", Nothing, "K",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)

            .AddSmallButton(RibbonGroup, "Downloads", 3502, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.Download,
                NORNERIO.Standard.RessourcenFiles.eIcons32.Download,
                 "Navigiert zum Ordner «Downloads».",
                 "Downloads", Nothing, "O",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)
        End With
    End Sub

    ''' <summary>
    ''' TwoRows stacks the four small buttons (3510 to 3513) in two rows of two, instead of one row
    ''' or three rows.
    ''' </summary>
    Private Sub Create_Explorer_Ansicht(ByRef RibbonGroup As RibbonPageGroup)
        RibbonGroup.ItemsLayout = RibbonPageGroupItemsLayout.TwoRows
        With _Ribbon
            .AddSmallButton(RibbonGroup, "Details", 3510, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.NoProp_2,
                NORNERIO.Standard.RessourcenFiles.eIcons32.NoProp_2,
                 "Zeigt die Dateien als Tabelle mit Größe, Typ und Änderungsdatum an.",
                 "Details", Nothing, "T",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)

            .AddSmallButton(RibbonGroup, "Liste", 3511, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.Liste,
                NORNERIO.Standard.RessourcenFiles.eIcons32.Liste,
                 "Zeigt die Dateien als einfache Liste an.",
                 "Liste", Nothing, "L",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)

            .AddSmallButton(RibbonGroup, "Kacheln", 3512, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.Kacheln,
                NORNERIO.Standard.RessourcenFiles.eIcons32.Kacheln,
                 "Zeigt die Dateien als Kacheln an.",
                 "Kacheln", Nothing, "C",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)

            .AddSmallButton(RibbonGroup, "Große Symbole", 3513, 0,
                NORNERIO.Standard.RessourcenFiles.eIcons16.Large_Icons,
                NORNERIO.Standard.RessourcenFiles.eIcons32.Large_Icons,
                 "Zeigt die Dateien mit großen Symbolen an.",
                 "Große Symbole", Nothing, "G",
                 DevExpress.XtraBars.BarItemVisibility.Always,
                 True, Menu_Clicked, False)
        End With
    End Sub

    ''' <summary>
    ''' Values run without gaps from 1 to 30. None of them is 0, so an uninitialised variable of
    ''' this type, which defaults to 0, matches no tab. The Description text can differ from the
    ''' member name, for example Regionen shows "Räumliche Einheiten".
    ''' </summary>
    Public Enum eRibbonTabs As Integer
        <System.ComponentModel.Description("MultiBaseCS")> MultiBaseCS = 1
        <System.ComponentModel.Description("Browser")> Browser = 2
        <System.ComponentModel.Description("Import")> Import = 3
        <System.ComponentModel.Description("Export")> Export = 4
        <System.ComponentModel.Description("Extras")> Extras = 5
        <System.ComponentModel.Description("Hilfe")> Hilfe = 6
        <System.ComponentModel.Description("Explorer")> Explorer = 7
        <System.ComponentModel.Description("Stammdaten")> Stammdaten = 8
        <System.ComponentModel.Description("Orte und Gebiete")> OrteUndGebiete = 9
        <System.ComponentModel.Description("Räumliche Einheiten")> Regionen = 10
        <System.ComponentModel.Description("Bilder und Dokumente")> FileManager = 11
        <System.ComponentModel.Description("Importe")> Importe = 12
        <System.ComponentModel.Description("Eingabe")> Eingabe = 13
        <System.ComponentModel.Description("Gruppenansicht")> Gruppenansicht = 14
        <System.ComponentModel.Description("Korrekturliste")> Korrekturliste = 15
        <System.ComponentModel.Description("BatBase")> BatBase = 16
        <System.ComponentModel.Description("BirdBase")> BirdBase = 17
        <System.ComponentModel.Description("Liste")> Liste = 18
        <System.ComponentModel.Description("Karte")> Karte = 19
        <System.ComponentModel.Description("Kartenexport")> Kartenexport = 20
        <System.ComponentModel.Description("Auswertung")> Auswertung = 21
        <System.ComponentModel.Description("Etikettendruck")> Etiketten = 22
        <System.ComponentModel.Description("WebTile-Karte")> WebTileKarte = 23
        <System.ComponentModel.Description("Erweiterungen")> Erweiterungen = 24
        <System.ComponentModel.Description("Fischkataster")> Fischkataster = 25
        <System.ComponentModel.Description("Monitoring Wolf")> MonitoringWolf = 26
        <System.ComponentModel.Description("FFH-Monitoring")> FFHMonitoring = 27
        <System.ComponentModel.Description("Referenzpflege")> ReferenzPflege = 28
        <System.ComponentModel.Description("Briefe")> Briefe = 29
        <System.ComponentModel.Description("Abfragegenerator")> Abfragegenerator = 30
    End Enum

End Class
