' Runs the module header of the ribbon form: its custom header buttons, a search editor laid over
' a header placeholder, module-specific shortcut blocking, a wait overlay and the progress
' display. SuchfeldAnlegen creates the editor on PanelModuleCard and a blank, disabled placeholder
' button in the header. When the header draws that placeholder, the handler records its bounds and
' posts SuchfeldAusrichten, which moves the real editor on top of it. SuchfeldZeigen decides per
' module whether the search is shown and how it is labelled. Enter, the search button or a
' double-click start SucheAusfuehren; after a hit, a timer clears the field later unless the user
' has changed the text.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.XtraSplashScreen
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.Utils.Taskbar.Core
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
#End Region ' Imports

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Suchfeld: HeaderDescription + HeaderText"
    ''' <summary>
    ''' Leer, wenn kein Inhalt vorhanden.
    ''' </summary>
    Private Property HeaderDescription As String
        Get
            ' Assumes CustomHeaderButtons holds at least one entry and that the first is a
            ' GroupBoxButton. The Create methods below use Add, so their buttons come after it.
            Return CType(Me.layoutControlGroupModule.CustomHeaderButtons(0), GroupBoxButton).Caption
        End Get
        Set(value As String)
            ' Calls from another thread are marshalled with BeginInvoke, which returns at once, so
            ' a read straight after the set may still see the old caption. Before the handle
            ' exists the caption is set directly.
            If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
                Me.BeginInvoke(New MethodInvoker(Sub() SetHeaderDescriptionCore(value)))
            Else
                SetHeaderDescriptionCore(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Always re-enables the button, and hides it for an empty caption, so an empty getter result
    ''' means there is no description.
    ''' </summary>
    Private Sub SetHeaderDescriptionCore(value As String)
        Dim everButton = CType(Me.layoutControlGroupModule.CustomHeaderButtons(0), GroupBoxButton)
        everButton.Caption = value
        everButton.Enabled = True
        ' VB string comparison treats Nothing as equal to "", so Nothing also hides the button.
        everButton.Visible = CBool(IIf(value <> "", True, False))
    End Sub

    ''' <summary>
    ''' Reads and writes the group caption directly, with no thread marshalling, unlike
    ''' HeaderDescription.
    ''' </summary>
    Private Property HeaderText As String
        Get
            Return Me.layoutControlGroupModule.Text
        End Get
        Set(value As String)
            Me.layoutControlGroupModule.Text = value
        End Set
    End Property
#End Region ' Suchfeld: HeaderDescription + HeaderText

#Region "Suchfeld vs. Platzhalter"
    ''' <summary>
    ''' Does nothing if the ribbon has no button 10013; the caption is split over two lines.
    ''' </summary>
    Private Sub SetBeringungButtonCaption(IsAnlegen As Boolean)
        Dim b As BarButtonItem = _Ribbon.GetButton(10013)
        If b Is Nothing Then Return
        If IsAnlegen Then
            b.Caption = "Beringung" & vbNewLine & "anlegen"
        Else
            b.Caption = "Beringung" & vbNewLine & "bearbeiten"
        End If
    End Sub

    ''' <summary>
    ''' Each Create method returns early once its field is set, so a button is added to the header
    ''' only once. New buttons start hidden, and other code changes Visible.
    ''' </summary>
    Private Sub CreateBackButton()
        If _BackButton IsNot Nothing Then Return

        _BackButton = New GroupBoxButton()
        With _BackButton
            .ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Left2)
            .Caption = "Zurück"
            .UseCaption = False
            .ToolTip = "Zurück"
            .Visible = False
        End With

        Me.layoutControlGroupModule.CustomHeaderButtons.Add(_BackButton)
    End Sub 'CreateBackButton()

    ''' <summary>
    ''' Same create-once pattern as CreateBackButton; OrtsfehlerKnopfAktualisieren controls its
    ''' visibility and tooltip.
    ''' </summary>
    Private Sub CreateOrtsfehlerButton()
        If _OrtsfehlerButton IsNot Nothing Then Return

        _OrtsfehlerButton = New GroupBoxButton()
        With _OrtsfehlerButton
            .ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.MapPin_Fehlend)
            .Caption = "Informationen zu fehlenden Ortseigenschaften"
            .UseCaption = False
            .ToolTip = "Informationen zu fehlenden Ortseigenschaften"
            .Visible = False
        End With

        Me.layoutControlGroupModule.CustomHeaderButtons.Add(_OrtsfehlerButton)
    End Sub 'CreateOrtsfehlerButton()

    ''' <summary>
    ''' Shows the button only while FFHMonitoring is the selected page and reports a non-blank
    ''' Ortsfehler. In any other module, or with _FFHMonitoring Nothing, the text is "", so the
    ''' button hides and gets its default tooltip back.
    ''' </summary>
    Private Sub OrtsfehlerKnopfAktualisieren()
        If _OrtsfehlerButton Is Nothing Then Return

        ' If() short-circuits, so Ortsfehler is read only when the page matches and the object
        ' exists.
        Dim Ortsfehler = If(Me.NavBarControlEx.SelectedPage = NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.FFHMonitoring AndAlso _FFHMonitoring IsNot Nothing, _FFHMonitoring.Ortsfehler.Trim(), "")

        If Ortsfehler = "" Then
            _OrtsfehlerButton.Visible = False
            _OrtsfehlerButton.ToolTip = "Informationen zu fehlenden Ortseigenschaften"
        Else
            _OrtsfehlerButton.ToolTip = "Fehlende Ortseigenschaften:" & vbNewLine & Ortsfehler

            _OrtsfehlerButton.Visible = True
        End If
    End Sub 'OrtsfehlerKnopfAktualisieren()

    Private Sub CreateCloseButton()
        If _CloseButton IsNot Nothing Then Return

        _CloseButton = New GroupBoxButton()
        With _CloseButton
            .ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Exit2)
            .Caption = "Modul schließen"
            .UseCaption = False
            .ToolTip = "Modul schließen"
            .Visible = False
        End With

        Me.layoutControlGroupModule.CustomHeaderButtons.Add(_CloseButton)
    End Sub 'CreateCloseButton()

#Region "ID/GUID/Ring-Suche"
    ''' <summary>
    ''' The guard checks the placeholder, so later calls do nothing. The editor is an ordinary
    ''' control on PanelModuleCard, while the placeholder only reserves space in the header for the
    ''' editor to cover.
    ''' </summary>
    Private Sub SuchfeldAnlegen()
        If _SuchfeldPlatzhalter IsNot Nothing Then Return

        _Suchfeld = New ButtonEdit()
        With _Suchfeld
            .Name = "Suchfeld"
            .Visible = False
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right
            .AccessibleName = "ID-Suche"
            .AccessibleDescription = "Suchtext für die Suche nach GUIDs, IDs, Ringnummern und Aktenzeichen"
            ' Input is forced to upper case, and the prompt text shows while the field is empty.
            .Properties.CharacterCasing = CharacterCasing.Upper
            .Properties.NullValuePromptShowForEmptyValue = True

            .Properties.Buttons.Clear()
            .Properties.Buttons.Add(New EditorButton(ButtonPredefines.Search) With {.ToolTip = "Suchen"})
        End With
        PanelModuleCard.Controls.Add(_Suchfeld)
        ' BringToFront lets the editor paint over the header, and the tab indexes put it ahead of
        ' layoutControlModule.
        _Suchfeld.BringToFront()
        _Suchfeld.TabIndex = 0
        Me.layoutControlModule.TabIndex = 1

        _SuchfeldPlatzhalter = New GroupBoxButton()
        With _SuchfeldPlatzhalter
            .Caption = "Suche"
            .UseCaption = False
            .Enabled = False
            .Visible = False
        End With

        ' Sized before Add, so the header already knows the placeholder's width on its first
        ' layout.
        SuchfeldPlatzhalterBemessen()

        Me.layoutControlGroupModule.CustomHeaderButtons.Add(_SuchfeldPlatzhalter)
    End Sub 'SuchfeldAnlegen()

    ''' <summary>
    ''' The placeholder's width comes only from a blank bitmap: the width of cSuchfeldMuster in the
    ''' editor font plus 1.5 times the editor height. For example, text 120 px and height 20 px give
    ''' 120 + 20 + 10 = 150. Returns True only when a new bitmap was set, which means the header
    ''' will lay out and draw again.
    ''' </summary>
    Private Function SuchfeldPlatzhalterBemessen() As Boolean
        If _SuchfeldPlatzhalter Is Nothing OrElse _Suchfeld Is Nothing Then
            Return False
        End If

        ' Stored so SuchfeldAusrichten can notice a later change in the editor's height and
        ' measure again.
        _SuchfeldHoeheBemessen = _Suchfeld.Height
        Dim breite = TextRenderer.MeasureText(cSuchfeldMuster, _Suchfeld.Font).Width + _Suchfeld.Height + _Suchfeld.Height \ 2

        ' The width is unchanged, so the existing bitmap stays and the header is not disturbed.
        If _SuchfeldPlatzhalterBild IsNot Nothing AndAlso _SuchfeldPlatzhalterBild.Width = breite Then
            Return False
        End If

        _SuchfeldPlatzhalterBild = New Bitmap(breite, 16)
        _SuchfeldPlatzhalter.ImageOptions.Image = _SuchfeldPlatzhalterBild

        Return True
    End Function 'SuchfeldPlatzhalterBemessen()

    ''' <summary>
    ''' Only the placeholder is handled. Setting Handled suppresses its default drawing, so the area
    ''' under the editor stays empty.
    ''' </summary>
    Private Sub layoutControlGroupModule_CustomDrawHeaderButton(sender As Object, e As DevExpress.XtraEditors.GroupBoxButtonCustomDrawEventArgs) Handles layoutControlGroupModule.CustomDrawHeaderButton
        If _SuchfeldPlatzhalter Is Nothing OrElse Not e.Button Is _SuchfeldPlatzhalter Then
            Return
        End If

        e.Handled = True

        ' Repeated paints with the same bounds do nothing, so ordinary repaints cause no
        ' realignment.
        If e.Bounds = _SuchfeldBereich Then
            Return
        End If

        _SuchfeldBereich = e.Bounds

        ' The flag combines several bound changes into one queued SuchfeldAusrichten call.
        ' BeginInvoke moves the editor after the paint handler finishes, not during it.
        If _SuchfeldAusrichtenAngefordert OrElse Not Me.IsHandleCreated Then
            Return
        End If

        _SuchfeldAusrichtenAngefordert = True
        Me.BeginInvoke(New MethodInvoker(AddressOf SuchfeldAusrichten))
    End Sub 'layoutControlGroupModule_CustomDrawHeaderButton()

    ''' <summary>
    ''' Clears the request flag first, so a draw during this method can queue the next alignment.
    ''' </summary>
    Private Sub SuchfeldAusrichten()
        _SuchfeldAusrichtenAngefordert = False

        If Me.IsDisposed OrElse _Suchfeld Is Nothing OrElse _Suchfeld.IsDisposed Then
            Return
        End If

        If Not _SuchfeldPlatzhalter.Visible OrElse _SuchfeldBereich.IsEmpty Then
            _Suchfeld.Visible = False
            Return
        End If

        ' If the height changed and measuring produced a new bitmap, the header will draw new
        ' bounds and post another alignment, so positioning now would use stale bounds.
        If _Suchfeld.Height <> _SuchfeldHoeheBemessen AndAlso SuchfeldPlatzhalterBemessen() Then
            Return
        End If

        ' Editor and header live in different parents, so the bounds pass through screen
        ' coordinates to reach PanelModuleCard's client space.
        Dim bereich = PanelModuleCard.RectangleToClient(layoutControlModule.RectangleToScreen(_SuchfeldBereich))
        ' Keeps the editor's own height and centres it vertically. For example, an area with top 4
        ' and height 24 and an editor 20 high gives top 4 + (24 - 20) \ 2 = 6.
        Dim bereich2 = New Rectangle(bereich.Left, bereich.Top + (bereich.Height - _Suchfeld.Height) \ 2, bereich.Width, _Suchfeld.Height)

        ' Bounds are assigned only on a real change, so idle repaints do not trigger a new layout.
        If _Suchfeld.Bounds <> bereich2 Then
            _Suchfeld.Bounds = bereich2
        End If

        If Not _Suchfeld.Visible Then
            _Suchfeld.Visible = True
            _Suchfeld.BringToFront()
        End If
    End Sub 'SuchfeldAusrichten()

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so each module is paired with its own object check. The
    ''' result is True only for EingabeRapidfeuer, BatBase or BirdBase with a loaded object.
    ''' </summary>
    Private Function SuchfeldImModul(Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule) As Boolean
        Return Modul = NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.EingabeRapidfeuer AndAlso _Eingabe IsNot Nothing OrElse
            Modul = NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BatBase AndAlso _BatBase IsNot Nothing OrElse
            Modul = NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BirdBase AndAlso _BirdBase IsNot Nothing
    End Function 'SuchfeldImModul()

    Private Sub SuchfeldZeigen()
        If _SuchfeldPlatzhalter Is Nothing OrElse _Suchfeld Is Nothing Then Return

        Dim Modul = Me.NavBarControlEx.SelectedPage

        ' On a module change, a pending clear is cancelled and the old text removed, so a value
        ' from one module is never searched in another.
        If Modul <> _SuchfeldModul Then
            _SuchfeldModul = Modul
            SuchfeldLeerenAbbrechen()
            _Suchfeld.EditValue = Nothing

            SuchfeldBeschriften(Modul)
        End If

        Dim ModulSortierbar As Boolean = SuchfeldImModul(Modul)

        ' Visible is assigned only when it differs, so the header is touched only on a real
        ' change.
        If _SuchfeldPlatzhalter.Visible <> ModulSortierbar Then
            _SuchfeldPlatzhalter.Visible = ModulSortierbar
        End If

        If Not ModulSortierbar Then
            SuchfeldLeerenAbbrechen()
            ' Resetting the stored bounds to Empty means that when the placeholder is shown again,
            ' its first draw differs and queues a new alignment.
            _SuchfeldBereich = Rectangle.Empty
            _Suchfeld.Visible = False
        End If
    End Sub 'SuchfeldZeigen()

    Private Sub SuchfeldBeschriften(Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule)
        Dim sPromptText As String
        Dim sTooltip As String

        ' Case Else covers every other module; SuchfeldImModul decides whether the field is shown
        ' at all.
        Select Case Modul
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BatBase
                sPromptText = "Ringnummer, ID oder GUID"
                sTooltip = "Zeigt die Beringung zur eingegebenen Ringnummer oder zur ID bzw. GUID einer ihrer Beobachtungen."

            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BirdBase
                sPromptText = "Ring, Aktenzeichen, ID oder GUID"
                sTooltip = "Zeigt die Beringung zur GUID, ID oder zum Aktenzeichen einer Beobachtung oder zum Ring, eingegeben als Ringserie und Nummer oder als Zentrale, Ringserie und Nummer."

            Case Else ' z.B. NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.EingabeRapidfeuer
                sPromptText = "ID oder GUID"
                sTooltip = "Lädt die Beobachtung mit der eingegebenen ID oder GUID."
        End Select

        _Suchfeld.Properties.NullValuePrompt = sPromptText
        ' All modules share the second tooltip line describing Enter, the magnifier and the
        ' double-click.
        _Suchfeld.ToolTip = sTooltip & vbNewLine & "Eingabetaste oder Lupe startet die Suche; ein Doppelklick fügt die Zwischenablage ein und sucht sofort."
    End Sub 'SuchfeldBeschriften()

    ''' <summary>
    ''' RibbonControl_ShortcutItemClick uses this to keep ribbon shortcuts from firing while the
    ''' user types in the field.
    ''' </summary>
    Private Function SuchfeldHatFokus() As Boolean
        Return _Suchfeld IsNot Nothing AndAlso
            _Suchfeld.Visible AndAlso
            _Suchfeld.EditorContainsFocus
    End Function 'SuchfeldHatFokus()

    Private Sub SucheAusfuehren()
        ' _SucheLaeuft blocks re-entry, so a second trigger while SearchData runs returns
        ' immediately.
        If _Suchfeld Is Nothing OrElse _SucheLaeuft Then Return

        ' Cancels an earlier hit's pending clear, so its timer cannot empty the new text.
        SuchfeldLeerenAbbrechen()

        Dim sData = _Suchfeld.Text.Trim()

        If sData = "" Then Return

        Dim Gefunden = False

        _SucheLaeuft = True

        ' Exceptions are shown to the user, and Finally always releases the re-entry flag.
        Try
            Gefunden = SearchData(sData)
        Catch ex As Exception
            ShowErrorMessage(ex, "")
        Finally
            _SucheLaeuft = False
        End Try

        ' The form may have been closed while the search ran.
        If _Suchfeld.IsDisposed Then Return

        ' A hit schedules clearing of the field. A miss keeps the text, focused and fully
        ' selected, for correction.
        If Gefunden Then
            SuchfeldSpaeterLeeren(sData)
        ElseIf _Suchfeld.Visible Then
            _Suchfeld.Focus()
            _Suchfeld.SelectAll()
        End If
    End Sub 'SucheAusfuehren()

    ''' <summary>
    ''' Restarts the countdown from zero on each hit by stopping the timer before setting the
    ''' interval. Because Tick is bound with Handles, assigning the new Timer connects its handler.
    ''' </summary>
    Private Sub SuchfeldSpaeterLeeren(Treffertext As String)
        _SuchfeldTreffertext = Treffertext

        If _Timer_Suchfeld Is Nothing Then
            _Timer_Suchfeld = New System.Windows.Forms.Timer()
        End If

        With _Timer_Suchfeld
            .Stop()
            .Enabled = False
            .Interval = cSuchfeldLeerenMs
            .Enabled = True
            .Start()
        End With
    End Sub 'SuchfeldSpaeterLeeren()


    ''' <summary>
    ''' Emptying _SuchfeldTreffertext also disarms a Tick that is already queued, since the Tick
    ''' handler returns on "".
    ''' </summary>
    Private Sub SuchfeldLeerenAbbrechen()
        _SuchfeldTreffertext = ""
        If _Timer_Suchfeld Is Nothing Then Return
        With _Timer_Suchfeld
            .Stop()
            .Enabled = False
        End With
    End Sub 'SuchfeldLeerenAbbrechen()

    Private Sub _Timer_Suchfeld_Tick(sender As Object, e As EventArgs) Handles _Timer_Suchfeld.Tick
        ' Copied before SuchfeldLeerenAbbrechen empties the field; that call also stops the timer,
        ' so each hit clears at most once.
        Dim sTreffertext = _SuchfeldTreffertext

        SuchfeldLeerenAbbrechen()

        If sTreffertext = "" Then Return
        If _Suchfeld Is Nothing OrElse _Suchfeld.IsDisposed Then Return
        ' Clears only text that still matches the hit. If the hit was "AB123" and the user has
        ' typed "AB124", the field is kept.
        If _Suchfeld.Text.Trim() <> sTreffertext Then Return

        _Suchfeld.EditValue = Nothing
    End Sub '_Timer_Suchfeld_Tick()

    Private Sub _Suchfeld_KeyDown(sender As Object, e As KeyEventArgs) Handles _Suchfeld.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Suppressing the key press stops Enter from also reaching the editor's default
                ' handling.
                e.Handled = True
                e.SuppressKeyPress = True
                SucheAusfuehren()

            Case Keys.Escape
                ' Escape is consumed only when there is text, so in an empty field it reaches
                ' other handlers.
                If _Suchfeld.Text <> "" Then
                    e.Handled = True
                    e.SuppressKeyPress = True
                    SuchfeldLeerenAbbrechen()
                    _Suchfeld.EditValue = Nothing
                End If
        End Select
    End Sub '_Suchfeld_KeyDown()

    Private Sub _Suchfeld_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles _Suchfeld.ButtonClick
        SucheAusfuehren()
    End Sub '_Suchfeld_ButtonClick

    Private Sub _Suchfeld_DoubleClick(sender As Object, e As EventArgs) Handles _Suchfeld.DoubleClick
        ' A double-click on the editor's button is ignored, because ButtonClick already searches.
        Dim vi = TryCast(_Suchfeld.GetViewInfo(), ButtonEditViewInfo)
        If vi IsNot Nothing AndAlso vi.ButtonInfoByPoint(_Suchfeld.PointToClient(MousePosition)) IsNot Nothing Then Return

        Dim sData As String

        Try
            sData = Clipboard.GetText().Trim()
        Catch ex As ExternalException
            Return
        End Try

        If sData = "" Then Return
        ' GUIDs are reformatted with FormatGUID_Std before the search; other text is passed on
        ' trimmed.
        If clsGlobalFunctions.IsGUID(sData) Then sData = clsGlobalFunctions.FormatGUID_Std(sData)

        _Suchfeld.EditValue = sData
        SucheAusfuehren()
    End Sub
#End Region ' ID/GUID/Ring-Suche

    Private Sub RibbonControl_ShortcutItemClick(sender As Object, e As ShortcutItemClickEventArgs)
        ' While the field has focus, every ribbon shortcut except Ctrl+S is cancelled, so typing
        ' cannot trigger commands.
        If SuchfeldHatFokus() AndAlso e.Shortcut.Key <> (Keys.Control Or Keys.S) Then
            e.Cancel = True
        End If

        ' Keys reserved by the current module are cancelled whether or not the field has focus.
        If ModulBelegtKuerzel(e.Shortcut.Key) Then
            e.Cancel = True
        End If
    End Sub 'RibbonControl_ShortcutItemClick

    ''' <summary>
    ''' Ctrl+B and Ctrl+W are reserved in BatBase and BirdBase, Ctrl+G in Papierkorb, and nothing
    ''' elsewhere. True makes the ribbon ignore the shortcut.
    ''' </summary>
    Private Function ModulBelegtKuerzel(KeyData As Keys) As Boolean
        Select Case NavBarControlEx.SelectedPage
            Case ShortcutBar.eModule.BatBase, ShortcutBar.eModule.BirdBase
                Return KeyData = (Keys.Control Or Keys.B) OrElse KeyData = (Keys.Control Or Keys.W)

            Case ShortcutBar.eModule.Papierkorb
                Return KeyData = (Keys.Control Or Keys.G)

            Case Else
                Return False
        End Select
    End Function
#End Region ' Suchfeld vs. Platzhalter

#Region "BackCommand"
    Private Sub ExecuteBackCommand()

        ' Matched after trimming and lower-casing, so " ShowTables " selects "showtables"; unknown
        ' commands do nothing.
        Select Case _BackCommand.Trim().ToLower()
            Case "showtables"
                ' Each branch skips its action when the target object is Nothing.
                If _Liste IsNot Nothing Then
                    _Liste.ShowTables()
                End If

            Case "showdata"
                If _Liste IsNot Nothing Then
                    _Liste.RefreshList(True, 5, False)
                End If

            Case "closepapierkorb"
                If _Liste IsNot Nothing Then
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.None, "", "", "", False)
                End If

            Case "masterdata:spezielleartengruppen"
                If _Stammdaten IsNot Nothing Then
                    _Stammdaten.SetType(clsEnums.eMasterData.Spezielle_Arten_Gruppen, Nothing, "", True)
                End If
        End Select

    End Sub
#End Region ' BackCommand

#Region "Construct + CaptionButtonClick"
    ''' <summary>
    ''' Buttons are matched by reference, so each branch fires only for the exact instance its
    ''' Create method added.
    ''' </summary>
    Private Sub layoutControlGroupModule_CustomButtonClick(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles layoutControlGroupModule.CustomButtonClick

        If _BackButton IsNot Nothing AndAlso e.Button Is _BackButton Then
            ExecuteBackCommand()

        ElseIf _CloseButton IsNot Nothing AndAlso e.Button Is _CloseButton Then
            ' Passes -1 cast to eModule together with two True flags.
            CloseModul(CType(-1, NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule), True, True)
        ElseIf _OrtsfehlerButton IsNot Nothing AndAlso e.Button Is _OrtsfehlerButton Then
            _FFHMonitoring?.ZeigeOrtsfehler()
        End If

    End Sub

    ''' <summary>
    ''' Adds one hidden, fill-docked, borderless panel per eModule value, named from the numeric
    ''' value; value 3 gives "Panel_Modul_3".
    ''' </summary>
    Private Sub Create_ModulPanels()
        For Each Modul As Integer In CType([Enum].GetValues(GetType(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule)), Integer())
            Dim p As New PanelControl
            p.Name = "Panel_Modul_" & Modul

            With p
                .Dock = DockStyle.Fill
                .Visible = False
                .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
            End With

            PanelModule.Controls.Add(p)
        Next
    End Sub 'Create_ModulPanels()

    ''' <summary>
    ''' Removes the navigation group borders and padding, so the module area fills its layout item.
    ''' </summary>
    Private Sub InitLayoutIndents()
        Me.layoutControlGroupNavBar.GroupBordersVisible = False
        Me.lciModule.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlItem1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
    End Sub 'InitLayoutIndents()

#Region "WaitBar"
    ''' <summary>
    ''' The first call creates a skin-coloured text painter and the overlay on PanelModule. Later
    ''' calls only change the painter's text. Any exception is swallowed, so the caller continues
    ''' even without an overlay.
    ''' </summary>
    Private Sub ShowWaitBar(sText As String)
        Try
            If _WaitBarOverlay IsNot Nothing Then
                _WaitBarText.Text = sText
            Else
                Dim wo As OverlayWindowOptions

                _WaitBarText = New OverlayTextPainter(sText) With
                    {
                        .Color = DevExpress.LookAndFeel.LookAndFeelHelper.GetSystemColor(PanelModule.LookAndFeel, SystemColors.ControlText),
                        .Font = New Font(PanelModule.Font, FontStyle.Regular)
                    }
                wo = New OverlayWindowOptions() With {.CustomPainter = _WaitBarText}
                _WaitBarOverlay = SplashScreenManager.ShowOverlayForm(PanelModule, wo)
            End If
        Catch ex As Exception
        End Try
    End Sub 'ShowWaitBar()

    ''' <summary>
    ''' Finally resets both fields, the taskbar state and the "WaitBar" busy marker even if closing
    ''' throws, so the next ShowWaitBar builds a fresh overlay.
    ''' </summary>
    Private Sub CloseWaitBar()
        Try
            If _WaitBarOverlay IsNot Nothing Then SplashScreenManager.CloseOverlayForm(_WaitBarOverlay)
        Catch ex As Exception
        Finally
            _WaitBarOverlay = Nothing
            _WaitBarText = Nothing
            clsTaskleiste.Zustand(_App.System.MainWindow, TaskbarButtonProgressMode.NoProgress)
            _App.BusyEnd("WaitBar")
        End Try
    End Sub 'CloseWaitBar()
#End Region 'WaitBar

#End Region ' CaptionButtonClick

#Region "ProgressBar"
    ''' <summary>
    ''' With NewProgress True, the default, only the Fortschritt module is selected and every other
    ''' argument is ignored. Otherwise, the first call starts _ProgressBar through ProgressService,
    ''' and later calls update the existing one; IsWithLogs and the cancel question are set only at
    ''' start.
    ''' </summary>
    Private Sub InitProgress(Optional IsWithLogs As Boolean = False, Optional Title As String = "Aktion wird durchgeführt... Bitte warten...", Optional MinValue As Integer = 0, Optional MaxValue As Integer = 100, Optional Value As Integer = 0, Optional Increment As Integer = 1, Optional IsShowMarquee As Boolean = False, Optional InfoText As String = "", Optional IsWithMaster As Boolean = False, Optional MinValueMaster As Integer = 0, Optional MaxValueMaster As Integer = 100, Optional IncrementMaster As Integer = 1, Optional IsShowStatusImage As Boolean = False, Optional AllowCancel As Boolean = True, Optional CancelClick_Message As String = "Möchten Sie den aktuellen Vorgang abbrechen?", Optional NewProgress As Boolean = True)
        If NewProgress Then
            Select_Modul(ShortcutBar.eModule.Fortschritt, Nothing, "")
        Else

            If _ProgressBar Is Nothing Then
                _ProgressBar = ProgressService.Start(New clsProgressInfo() With {.IsWithLogs = IsWithLogs, .Title = Title, .MinValue = MinValue, .MaxValue = MaxValue, .Value = Value, .Increment = Increment, .IsShowMarquee = IsShowMarquee, .InfoText = InfoText, .AllowCancel = AllowCancel, .CancelFrage = CancelClick_Message})
            Else
                With _ProgressBar
                    .Title = Title
                    .MinValue = MinValue
                    .MaxValue = MaxValue
                    .Value = Value
                    .Increment = Increment
                    .IsShowMarquee = IsShowMarquee
                    .InfoText = InfoText
                    .AllowCancel = AllowCancel
                End With
            End If
        End If
    End Sub 'InitProgress()

    Private Sub EditOrtIntern(sGUID_Ort As String)
        ' A blank GUID opens nothing.
        If sGUID_Ort.Trim() = "" Then Return

        Me.UseWaitCursor = True
        Me.Cursor = Cursors.WaitCursor
        ' DoEvents lets the wait cursor paint while the dialog is built. The cursor is reset
        ' before ShowDialog, so the modal dialog is not shown under it.
        System.Windows.Forms.Application.DoEvents()
        Using f As New frmEditOrt(_App, sGUID_Ort)
            Me.UseWaitCursor = False
            Me.Cursor = Cursors.Default
            System.Windows.Forms.Application.DoEvents()

            ' Using disposes the dialog once it closes; the cursor reset is repeated afterwards.
            f.ShowDialog(_App.System.MainWindow)
        End Using

        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default
        System.Windows.Forms.Application.DoEvents()
    End Sub 'EditOrtIntern()

    ''' <summary>
    ''' Dropping the reference after Finish makes the next InitProgress with NewProgress False start
    ''' a new progress. The method also ends the "ProgressBar" busy marker and clears the taskbar
    ''' progress.
    ''' </summary>
    Private Sub CloseProgressBar()
        If _ProgressBar IsNot Nothing Then _ProgressBar.Finish()
        _ProgressBar = Nothing
        _App.BusyEnd("ProgressBar")

        clsTaskleiste.Zustand(_App.System.MainWindow, TaskbarButtonProgressMode.NoProgress)
    End Sub
#End Region ' ProgressBar

End Class
