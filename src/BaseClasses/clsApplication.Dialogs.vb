Imports System.IO
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.BaseClasses.Enums
Imports Microsoft.Samples

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>Dialogs of the application: task dialogs, file dialogs that remember their folder,
    ''' and message boxes with a "do not show again" check box.</summary>
    Partial Public Class clsApplication

        ''' <summary>A task dialog (heading, content, buttons, expandable details, footer).</summary>
        Public Function ShowTaskDialog(Owner As Object, Title As String, Heading As String,
                                       Optional Icon As TaskDialogIcon = TaskDialogIcon.Information,
                                       Optional Content As String = "",
                                       Optional Buttons As TaskDialogCommonButtons = TaskDialogCommonButtons.Ok,
                                       Optional ExpandedInfo As String = "",
                                       Optional Width As UInteger = 250UI,
                                       Optional Footer As String = "",
                                       Optional FooterIcon As TaskDialogIcon = TaskDialogIcon.Information) As clsGlobalFunctions.AKTaskDialogCommonButtons
            ' In an unattended test run no window may block, so the message goes to the "Testlauf"
            ' text log with line breaks flattened to spaces. OK is returned whatever Buttons asked
            ' for, so a caller that branches on Cancel or No always takes the OK path here.
            ' If(Content, "") keeps a Nothing content from failing.
            If TestLaufUnbeaufsichtigt Then
                AddTextLog("Testlauf", "Meldung: " & Heading & " " & If(Content, "").Replace(vbNewLine, " "), "")
                Return clsGlobalFunctions.AKTaskDialogCommonButtons.OK
            End If
            ' The splash of the start must not cover the dialog.
            RaiseEvent HideSplash()
            ' A Nothing Owner falls back to the main window. Every other argument is passed
            ' through unchanged, and the caller gets the button result.
            Return clsGlobalFunctions.ShowTaskDialog(If(Owner, System.MainWindow), Title, Heading, Icon, Content, Buttons, ExpandedInfo, Width, Footer, FooterIcon)
        End Function

        ''' <summary>
        ''' Open dialog; the folder is remembered in the registry under RegistrySection/RegistryKey.
        ''' Returns the chosen files, an empty list on cancel.
        ''' </summary>
        Public Function ShowOpenFileDialog(Title As String, RegistrySection As String, RegistryKey As String, Filter As String,
                                           Optional FilterIndex As Integer = 1, Optional Multiselect As Boolean = False) As List(Of String)
            Using dlg As New OpenFileDialog
                dlg.Title = Title
                dlg.Filter = Filter
                dlg.FilterIndex = FilterIndex
                dlg.Multiselect = Multiselect
                dlg.CheckFileExists = True
                ' The stored value is the full path of the last chosen file, not a folder. Only
                ' its folder is used as the start folder, and only while that folder still exists.
                ' Example: a stored "C:\Daten\liste.csv" starts the dialog in "C:\Daten". An empty
                ' or vanished value leaves the start folder to the dialog.
                Dim sLetzter As String = NetObjects.Registry.Get34uFormSetting(Version.AppTitle, RegistrySection, RegistryKey, "")
                If sLetzter.Trim <> "" AndAlso Directory.Exists(Path.GetDirectoryName(sLetzter)) Then dlg.InitialDirectory = Path.GetDirectoryName(sLetzter)
                ' Cancel gives a new empty list, never Nothing, so callers can test Count without
                ' a null check.
                If dlg.ShowDialog(System.MainWindow) <> DialogResult.OK Then Return New List(Of String)
                ' Only FileName, the first chosen file, is stored. That is enough for the next
                ' start folder, because all files of a multi-selection come from one folder.
                NetObjects.Registry.Save34uFormSetting(Version.AppTitle, RegistrySection, RegistryKey, dlg.FileName)
                Return dlg.FileNames.ToList
            End Using
        End Function

        ''' <summary>Save dialog; returns the chosen file, "" on cancel.</summary>
        Public Function ShowSaveFileDialog(Title As String, RegistrySection As String, RegistryKey As String, Filter As String,
                                           FilterIndex As Integer, DefaultExt As String, DefaultFileName As String) As String
            Using dlg As New SaveFileDialog
                dlg.Title = Title
                dlg.Filter = Filter
                dlg.FilterIndex = FilterIndex
                ' The extension may be given with a dot or a wildcard. TrimStart strips both, so
                ' "*.csv" becomes "csv": first the "*" goes, then the ".". AddExtension then
                ' appends it to a typed name that has none.
                dlg.DefaultExt = DefaultExt.TrimStart("."c, "*"c)
                dlg.AddExtension = True
                dlg.OverwritePrompt = True
                ' Same registry format as the open dialog. If a save and an open dialog use the
                ' same section and key, they share one remembered folder.
                Dim sLetzter As String = NetObjects.Registry.Get34uFormSetting(Version.AppTitle, RegistrySection, RegistryKey, "")
                If sLetzter.Trim <> "" AndAlso Directory.Exists(Path.GetDirectoryName(sLetzter)) Then dlg.InitialDirectory = Path.GetDirectoryName(sLetzter)
                dlg.FileName = DefaultFileName
                ' Cancel returns "", so callers must test for an empty string rather than Nothing.
                If dlg.ShowDialog(System.MainWindow) <> DialogResult.OK Then Return ""
                NetObjects.Registry.Save34uFormSetting(Version.AppTitle, RegistrySection, RegistryKey, dlg.FileName)
                Return dlg.FileName
            End Using
        End Function

        ''' <summary>
        ''' A message with a "Diese Meldung nicht mehr anzeigen" check box. Once the box was ticked
        ''' (stored in the registry), the message is not shown again and OK is returned.
        ''' </summary>
        Public Function MsgBoxCheckBox(Typ As eMsgBoxCheckBox, AdditionalText As String) As DialogResult
            ' Each message type gets its own registry value. Example: ProgrammBeenden gives
            ' "MsgBoxCheckBox_ProgrammBeenden", so ticking one message never silences another.
            Dim sKey As String = "MsgBoxCheckBox_" & Typ.ToString
            ' The stored tick is checked before anything else and answers OK. For ProgrammBeenden
            ' this means a ticked box lets the program close without asking.
            If NetObjects.Registry.Get34uAppSetting(Version.AppTitle, "Meldungen", sKey, "0") = "1" Then Return DialogResult.OK
            ' The test-run exit comes after the registry check and stores nothing, so a test run
            ' never sets the tick.
            If TestLaufUnbeaufsichtigt Then Return DialogResult.OK
            RaiseEvent HideSplash()

            Dim sText As String
            ' Only ProgrammBeenden switches to OK/Cancel below; every other type shows a single OK
            ' button.
            Dim oButtons As MessageBoxButtons = MessageBoxButtons.OK
            Select Case Typ
                Case eMsgBoxCheckBox.ProgrammBeenden
                    sText = "Möchten Sie " & Version.AppTitle & " beenden?"
                    oButtons = MessageBoxButtons.OKCancel
                Case eMsgBoxCheckBox.HintShowWebTileMap
                    sText = "Die Beobachtungen werden in der WebTile-Karte angezeigt. Zum Anzeigen der Kartenkacheln ist eine Internetverbindung notwendig."
                ' Case Else covers ID_Bundesland and any other value of the enum.
                Case Else
                    sText = "Das Bundesland der Datenbank wurde geändert. Listen, Karten und Auswertungen beziehen sich nun auf das gewählte Bundesland."
            End Select
            ' Extra text follows after a blank line. Nothing, or text of only spaces, adds
            ' nothing.
            If If(AdditionalText, "").Trim <> "" Then sText &= vbNewLine & vbNewLine & AdditionalText.Trim

            ' A hand-built form is used because a standard message box cannot carry the check box.
            ' The layout below is fixed to the 420×170 client area.
            Using frm As New Form With {.Text = Version.AppTitle, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False,
                                        .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(420, 170), .ShowInTaskbar = False}
                Dim lbl As New Label With {.Text = sText, .Location = New Point(12, 12), .Size = New Size(396, 90)}
                Dim chk As New CheckBox With {.Text = "Diese Meldung nicht mehr anzeigen", .Location = New Point(12, 108), .AutoSize = True}
                ' A lone OK sits at the right edge (x 333). When Cancel is present, OK moves left
                ' to 252 and Cancel takes 333.
                Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(If(oButtons = MessageBoxButtons.OK, 333, 252), 136)}
                frm.Controls.AddRange({lbl, chk, btnOK})
                ' Enter confirms with OK. Escape is bound only when a Cancel button exists.
                ' Closing with the window's close box yields Cancel even for the OK-only message.
                frm.AcceptButton = btnOK
                If oButtons = MessageBoxButtons.OKCancel Then
                    Dim btnCancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Location = New Point(333, 136)}
                    frm.Controls.Add(btnCancel)
                    frm.CancelButton = btnCancel
                End If
                Dim lResult As DialogResult = frm.ShowDialog(System.MainWindow)
                ' The tick is stored only together with OK. Since a stored tick later answers OK
                ' automatically, storing it after Cancel would turn a refusal into a permanent
                ' yes.
                If chk.Checked AndAlso lResult = DialogResult.OK Then
                    NetObjects.Registry.Save34uAppSetting(Version.AppTitle, "Meldungen", sKey, "1")
                End If
                Return lResult
            End Using
        End Function

        ''' <summary>The coat-of-arms icon of a federal state for the ribbon.</summary>
        Public Shared Function GetBundeslandIcon32(Bundesland As eBundeslaender) As eIcons32
            Dim oIcon As eIcons32
            ' The icon name is "Wappen_" plus the enum member's name, matched case-insensitively.
            ' A state without a matching icon member gets the generic NewBundeslandAbbildung
            ' picture.
            If [Enum].TryParse(Of eIcons32)("Wappen_" & Bundesland.ToString, True, oIcon) Then Return oIcon
            Return eIcons32.NewBundeslandAbbildung
        End Function

    End Class

End Namespace
