' Handles events raised by the form's modules and sub-forms, and turns them into navigation
' between modules. A list of GUIDs from one module is formatted into a SQL IN list and wrapped in
' a WHERE fragment. That fragment is applied as a filter to another module, or, when exactly one
' match exists, the matching item is opened directly. Most handlers first switch modules through
' Select_Modul or StoreAndSelect_Modul and only then check the module field for Nothing before
' using it. Long GUID lists are either checked against MaxQueryLength or split into IN lists of at
' most 1000 entries. The remaining handlers pass refresh, progress and map requests on to the
' form's shared buttons, status bar, progress bar and wait bar.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls
Imports System.Text
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx


Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Shows in the file manager every file linked to the given imports. The files are reached
    ''' through the imported data records, the locations of those records, the imported geometries,
    ''' and the journal and timeline entries of those locations. An empty list returns before the
    ''' wait cursor is set. The length of the finished filter is not compared with MaxQueryLength
    ''' here, unlike in the Beobachtungen and Orte handlers.
    ''' </summary>
    Private Sub _Importe_SearchFilesExtended(GUIDs_Import As List(Of String)) Handles _Importe.SearchFilesExtended
        Dim sbGUIDs_OrigFiles As New StringBuilder
        Dim sGUIDs_Parent As String = ""

        If GUIDs_Import.Count = 0 Then Exit Sub
        ' The wait cursor is set and DoEvents lets it paint before the module switch and the query
        ' building; the same properties are reset at the end.
        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()

        ' The module is switched before the filter is built; if _FileManager is still Nothing
        ' afterwards, the null-conditional call at the end skips filtering without any message.
        Select_Modul(ShortcutBar.eModule.BilderUndDokumente, Nothing, "")

        'Die GUIDs_ParentData bilden
        For Each sGUID_Import As String In GUIDs_Import
            ' Builds one comma-separated list of formatted import GUIDs, with a comma only between
            ' entries. For example, imports g1 and g2 give "g1,g2", each in the form FormatGUID
            ' returns for this connection.
            If sbGUIDs_OrigFiles.Length > 0 Then sbGUIDs_OrigFiles.Append(",")
            sbGUIDs_OrigFiles.Append(FormatGUID(sGUID_Import, _App.Database.OLEDBConnection, ",", True))
        Next
        sGUIDs_Parent = sbGUIDs_OrigFiles.ToString
        ' The builder is reused for the filter text, so it is cleared only after its content has
        ' been saved in sGUIDs_Parent.
        sbGUIDs_OrigFiles.Clear()

        'Die FileManager-Komponente anzeigen
        sbGUIDs_OrigFiles.Append("GUID_File IN (")
        ' The same import list is inserted into all seven UNION branches, so the final filter
        ' grows by roughly seven times the length of that list.
        sbGUIDs_OrigFiles.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_Daten FROM tblDaten WHERE GUID_Import IN (" & sGUIDs_Parent & ")) ")
        sbGUIDs_OrigFiles.Append("UNION ")
        sbGUIDs_OrigFiles.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_Ort FROM tblDaten WHERE GUID_Import IN (" & sGUIDs_Parent & ")) ")
        sbGUIDs_OrigFiles.Append("UNION ")
        sbGUIDs_OrigFiles.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Import IN (" & sGUIDs_Parent & ")) ")
        sbGUIDs_OrigFiles.Append("UNION ")
        ' The journal and timeline branches go one level deeper: files attached to journal or
        ' timeline entries are found through the location GUIDs of the imported data records or
        ' geometries.
        sbGUIDs_OrigFiles.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_GeometrieJournal FROM tblGeometrieJournal WHERE GUID_Ort IN (SELECT GUID_Ort FROM tblDaten WHERE GUID_Import IN (" & sGUIDs_Parent & "))) ")
        sbGUIDs_OrigFiles.Append("UNION ")
        sbGUIDs_OrigFiles.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_GeometrieJournal FROM tblGeometrieJournal WHERE GUID_Ort IN (SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Import IN (" & sGUIDs_Parent & "))) ")
        sbGUIDs_OrigFiles.Append("UNION ")
        sbGUIDs_OrigFiles.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_GeometrieTimeLine FROM tblGeometrieTimeLine WHERE GUID_Ort IN (SELECT GUID_Ort FROM tblDaten WHERE GUID_Import IN (" & sGUIDs_Parent & "))) ")
        sbGUIDs_OrigFiles.Append("UNION ")
        sbGUIDs_OrigFiles.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_GeometrieTimeLine FROM tblGeometrieTimeLine WHERE GUID_Ort IN (SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Import IN (" & sGUIDs_Parent & "))) ")
        sbGUIDs_OrigFiles.Append(")")
        ' The filter is a complete "GUID_File IN (...)" predicate without the WHERE keyword,
        ' passed together with a descriptive text.
        _FileManager?.SetFilter(sbGUIDs_OrigFiles.ToString,
                                "Filter nach Import (erweitert)")

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows in the file manager the files attached to data records whose GUID_Herkunft is one of
    ''' the given GUIDs. The GUIDs are grouped into IN lists of at most 1000 entries, joined by OR.
    ''' For 2300 GUIDs the condition becomes "GUID_Herkunft IN (1000 GUIDs) OR GUID_Herkunft IN
    ''' (1000 GUIDs) OR GUID_Herkunft IN (300 GUIDs)". sbGUIDs_Ort first collects the GUIDs and is
    ''' then reused for the filter text.
    ''' </summary>
    Private Sub _Stammdaten_SearchFiles(GUIDs_Import As List(Of String)) Handles _Stammdaten.SearchFiles
        Dim sbGUIDs_Ort As New StringBuilder
        Dim sHerkunft As String = ""

        Dim GUIDsList_Herkunft As List(Of String)
        Dim iHerkunftCounter As Integer

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()

        ' The wait cursor is already set at this point, so the early exit must reset both cursor
        ' properties itself.
        If GUIDs_Import Is Nothing OrElse GUIDs_Import.Count = 0 Then
            Me.Cursor = Cursors.Default
            Me.UseWaitCursor = False
            Exit Sub
        End If

        Select_Modul(ShortcutBar.eModule.BilderUndDokumente, Nothing, "")

        'Die Where-Klausel für das Untermodul Beobachtungen bilden
        GUIDsList_Herkunft = New List(Of String)
        iHerkunftCounter = 0
        For Each GUID_Import As String In GUIDs_Import
            If sbGUIDs_Ort.Length > 0 Then sbGUIDs_Ort.Append(",")
            sbGUIDs_Ort.Append(FormatGUID(GUID_Import, _App.Database.OLEDBConnection, ",", True))
            iHerkunftCounter += 1

            ' When a group reaches 1000 entries, it is closed as its own IN clause and both
            ' counter and builder restart. With exactly 1000 GUIDs the builder is empty after the
            ' loop, so the check below adds no second clause.
            If iHerkunftCounter = 1000 Then
                iHerkunftCounter = 0
                GUIDsList_Herkunft.Add("GUID_Herkunft IN (" & sbGUIDs_Ort.ToString & ")")
                sbGUIDs_Ort.Clear()
            End If
        Next
        If sbGUIDs_Ort.Length > 0 Then GUIDsList_Herkunft.Add("GUID_Herkunft IN (" & sbGUIDs_Ort.ToString & ")")
        ' With a single group no OR appears, and the condition is just one IN clause.
        sHerkunft = String.Join(" OR ", GUIDsList_Herkunft)
        sbGUIDs_Ort.Clear()

        'Die FileManager-Komponente anzeigen
        sbGUIDs_Ort.Append("GUID_File IN (")
        ' Only the link from the data records is searched here, in contrast to the seven-branch
        ' union used for imports.
        sbGUIDs_Ort.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_Daten FROM tblDaten WHERE " & sHerkunft & ") ")
        sbGUIDs_Ort.Append(")")
        _FileManager?.SetFilter(sbGUIDs_Ort.ToString,
                                "Filter nach Herkunft")

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub



    ''' <summary>
    ''' Opens the Datensaetze_Kategorien module and applies the received where clause unchanged.
    ''' WhereClause arrives without the WHERE keyword, which is added only to the displayed
    ''' FilterText. The cursor reset at the end clears a wait cursor if one is active.
    ''' </summary>
    Private Sub _Stammdaten_SearchBeobachtungen(WhereClause As String) Handles _Stammdaten.SearchBeobachtungen

        Select_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, Nothing, "")
        If _Liste IsNot Nothing Then
            _Liste.IsShowSQLFilter = True
            _Liste.FilterText = "WHERE " & WhereClause
            _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Filter, WhereClause, "", "", False)
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Used by both the Auswertungen and KorrekturElemente modules: looks up the data records with
    ''' the given GUIDs and navigates according to the number of hits. No hit shows a notice, one
    ''' hit opens that record directly, and two or more switch to the filtered
    ''' Datensaetze_Kategorien list. For example, GUIDs g1 and g2 produce the Filter
    ''' "tblDaten.GUID_Daten IN (g1,g2)" and a WhereClause with a leading WHERE.
    ''' </summary>
    Private Sub _Auswertungen_SearchBeobachtungen(GUIDs_Daten As List(Of String)) _
         Handles _Auswertungen.SearchBeobachtungen, _KorrekturElemente.SearchBeobachtungen

        Dim ds As DataSet
        Dim sbGUIDs_Daten As New StringBuilder
        Dim WhereClause As String
        Dim Filter As String

        If GUIDs_Daten Is Nothing Then Exit Sub
        If GUIDs_Daten.Count = 0 Then Exit Sub

        For Each sGUID_Daten As String In GUIDs_Daten
            If sbGUIDs_Daten.Length > 0 Then sbGUIDs_Daten.Append(",")
            sbGUIDs_Daten.Append(NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(sGUID_Daten, _App.Database.OLEDBConnection, ",", True))
        Next

        'Den Filter in die Where-Klausel des SQL-Strings umsetzen
        WhereClause = "WHERE tblDaten.GUID_Daten IN (" & sbGUIDs_Daten.ToString & ")"
        ' Filter is passed to SetFilter, while WhereClause is shown to the user and used in the
        ' count query; the two must stay identical apart from the WHERE keyword.
        Filter = "tblDaten.GUID_Daten IN (" & sbGUIDs_Daten.ToString & ")"

        ' The length limit is checked on Filter before any query runs; above MaxQueryLength only a
        ' warning appears, and no module is switched.
        If Filter.Length > _App.Database.MaxQueryLength Then

            ZeigeMeldung("Zu viele Beobachtungen ausgewählt",
                         "Die Beobachtungen können nicht gefiltert werden, da die Abfrage zu lang für das Datenbanksystem ist." & vbNewLine &
                         "Bitte reduzieren Sie die Anzahl der ausgewählten Beobachtungen.",
                         Microsoft.Samples.TaskDialogIcon.Warning,
                         Microsoft.Samples.TaskDialogCommonButtons.Ok)

        Else
            'Anzahl der Beobachtungen abfragen
            ds = _App.Database.GetDataset("SELECT tblDaten.GUID_Daten AS GUID_Daten, tblDaten.ID_AddIn AS ID_AddIn, tblDaten.GUID_Group AS GUID_Group " &
                                           "FROM tblDaten " & WhereClause)
            ' A Nothing dataset ends the handler without any message.
            If ds Is Nothing Then Exit Sub

            Select Case ds.Tables(0).Rows.Count
                Case 0
                    ZeigeMeldung("Keine Beobachtungen gefunden",
                                 "Es sind keine Beobachtungen vorhanden, die die angegebenen Fehler aufweisen.",
                                 Microsoft.Samples.TaskDialogIcon.Information,
                                 Microsoft.Samples.TaskDialogCommonButtons.Ok)

                Case 1
                    ' For a single hit the order of the checks matters. An ID_AddIn above zero
                    ' opens the add-in form even if the record belongs to a group. Only otherwise
                    ' does a non-empty GUID_Group open the group, and a plain record opens the
                    ' standard entry form. Through NZ, NULL columns count as 0 or as an empty
                    ' string.
                    If CInt(NZ(ds.Tables(0).Rows(0).Item("ID_AddIn"), 0)) > 0 Then    'es handelt sich um eine Nicht-Standard-Eingabe
                        ShowAddIn(FormatGUID_Std(NZ(ds.Tables(0).Rows(0).Item("GUID_Daten"), "").ToString),
                                  CInt(NZ(ds.Tables(0).Rows(0).Item("ID_AddIn"), 0)))

                    ElseIf Not GUID_Empty(NZ(ds.Tables(0).Rows(0).Item("GUID_Group"), "").ToString) Then   'dieser Datensatz ist Teil einer Gruppe
                        ShowGroup(FormatGUID_Std(NZ(ds.Tables(0).Rows(0).Item("GUID_Group"), "").ToString))

                    Else
                        ShowEingabe(FormatGUID_Std(NZ(ds.Tables(0).Rows(0).Item("GUID_Daten"), "").ToString))

                    End If

                ' The module is switched only in this branch; the single-hit branch opens a form
                ' without changing modules.
                Case Else
                    '2 und mehr Beobachtungen gefunden
                    Select_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, Nothing, "")

                    If _Liste IsNot Nothing Then
                        _Liste.IsShowSQLFilter = True
                        _Liste.FilterText = WhereClause
                        _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Filter, Filter, "", "", False)
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Same flow as _Auswertungen_SearchBeobachtungen, except that the given GUIDs are file GUIDs.
    ''' The filter selects data records whose GUID_Daten appears as GUID_Parent of those files in
    ''' tblFilesMapping. A single file linked to several records can therefore lead to the
    ''' two-or-more case.
    ''' </summary>
    Private Sub _FileManager_SearchBeobachtungen(GUID_Files As List(Of String)) Handles _FileManager.SearchBeobachtungen
        Dim ds As DataSet
        Dim sbGUIDs_Files As New StringBuilder
        Dim WhereClause As String
        Dim Filter As String

        If GUID_Files Is Nothing Then Exit Sub
        If GUID_Files.Count = 0 Then Exit Sub

        For Each GUIDs_File As String In GUID_Files
            If sbGUIDs_Files.Length > 0 Then sbGUIDs_Files.Append(",")
            sbGUIDs_Files.Append(NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(GUIDs_File, _App.Database.OLEDBConnection, ",", True))
        Next

        'Den Filter in die Where-Klausel des SQL-Strings umsetzen
        WhereClause = "WHERE tblDaten.GUID_Daten IN (SELECT GUID_Parent FROM tblFilesMapping WHERE GUID_File IN (" & sbGUIDs_Files.ToString & "))"
        Filter = "tblDaten.GUID_Daten IN (SELECT GUID_Parent FROM tblFilesMapping WHERE GUID_File IN (" & sbGUIDs_Files.ToString & "))"

        ' The check measures only the filter text, which here includes the fixed subquery around
        ' the file list.
        If Filter.Length > _App.Database.MaxQueryLength Then

            ZeigeMeldung("Zu viele Dateien ausgewählt",
                         "Die Beobachtungen können nicht gefiltert werden, da die Abfrage zu lang für das Datenbanksystem ist." & vbNewLine &
                         "Bitte reduzieren Sie die Anzahl der ausgewählten Dateien.",
                         Microsoft.Samples.TaskDialogIcon.Warning,
                         Microsoft.Samples.TaskDialogCommonButtons.Ok)

        Else
            'Anzahl der Beobachtungen abfragen
            ds = _App.Database.GetDataset("SELECT tblDaten.GUID_Daten AS GUID_Daten, tblDaten.ID_AddIn AS ID_AddIn, tblDaten.GUID_Group AS GUID_Group " &
                                           "FROM tblDaten " & WhereClause)
            If ds Is Nothing Then Exit Sub

            Select Case ds.Tables(0).Rows.Count
                Case 0
                    ZeigeMeldung("Keine Beobachtungen gefunden",
                                 "Es sind keine Beobachtungen vorhanden, denen die ausgewählten Dateien zugeordnet sind.",
                                 Microsoft.Samples.TaskDialogIcon.Information,
                                 Microsoft.Samples.TaskDialogCommonButtons.Ok)

                Case 1
                    If CInt(NZ(ds.Tables(0).Rows(0).Item("ID_AddIn"), 0)) > 0 Then    'es handelt sich um eine Nicht-Standard-Eingabe
                        ShowAddIn(FormatGUID_Std(NZ(ds.Tables(0).Rows(0).Item("GUID_Daten"), "").ToString),
                              CInt(NZ(ds.Tables(0).Rows(0).Item("ID_AddIn"), 0)))

                    ElseIf Not GUID_Empty(NZ(ds.Tables(0).Rows(0).Item("GUID_Group"), "")) Then   'dieser Datensatz ist Teil einer Gruppe
                        ShowGroup(FormatGUID_Std(NZ(ds.Tables(0).Rows(0).Item("GUID_Group"), "").ToString))

                    Else
                        ShowEingabe(FormatGUID_Std(NZ(ds.Tables(0).Rows(0).Item("GUID_Daten"), "").ToString))

                    End If

                Case Else
                    '2 und mehr Beobachtungen gefunden
                    Select_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, Nothing, "")

                    If _Liste IsNot Nothing Then
                        _Liste.IsShowSQLFilter = True
                        _Liste.FilterText = WhereClause
                        _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Filter, Filter, "", "", False)
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Used by both Auswertungen and KorrekturElemente for locations: counts the matching
    ''' tblGeometrie rows and warns when there are none. A single hit is shown as the selected
    ''' location in grid view. Several hits are shown in tree view, filtered by the IN list.
    ''' </summary>
    Private Sub _Auswertungen_SearchOrte(GUIDs_Ort As List(Of String)) _
        Handles _Auswertungen.SearchOrte, _KorrekturElemente.SearchOrte

        Dim ds As DataSet
        Dim sbGUIDs_Ort As New StringBuilder
        Dim WhereClause As String
        Dim Filter As String

        If GUIDs_Ort Is Nothing Then Exit Sub
        If GUIDs_Ort.Count = 0 Then Exit Sub

        For Each sGUID_Ort As String In GUIDs_Ort
            If sbGUIDs_Ort.Length > 0 Then sbGUIDs_Ort.Append(",")
            sbGUIDs_Ort.Append(NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(sGUID_Ort, _App.Database.OLEDBConnection, ",", True))
        Next

        'Den Filter in die Where-Klausel des SQL-Strings umsetzen
        WhereClause = "WHERE tblGeometrie.GUID_Ort IN (" & sbGUIDs_Ort.ToString & ")"
        Filter = "tblGeometrie.GUID_Ort IN (" & sbGUIDs_Ort.ToString & ")"

        If Filter.Length > _App.Database.MaxQueryLength Then

            ZeigeMeldung("Zu viele Orte ausgewählt",
                         "Die Orte können nicht gefiltert werden, da die Abfrage zu komplex für das Datenbanksystem ist." & vbNewLine &
                         "Bitte reduzieren Sie die Anzahl der ausgewählten Orte.",
                         Microsoft.Samples.TaskDialogIcon.Warning,
                         Microsoft.Samples.TaskDialogCommonButtons.Ok)

        Else
            'Anzahl der Orte abfragen
            ds = _App.Database.GetDataset("SELECT tblGeometrie.GUID_Ort AS GUID_Ort " &
                                           "FROM tblGeometrie " & WhereClause)
            If ds Is Nothing Then Exit Sub

            Select Case ds.Tables(0).Rows.Count
                Case 0
                    ZeigeMeldung("Keine Orte gefunden",
                                 "Es sind keine Orte vorhanden, die die angegebenen Fehler aufweisen.",
                                 Microsoft.Samples.TaskDialogIcon.Information,
                                 Microsoft.Samples.TaskDialogCommonButtons.Ok)

                ' One hit is only selected, not filtered: GUID_SelectedOrt receives the GUID in
                ' standard format, and no SQL filter is applied.
                Case 1
                    Select_Modul(ShortcutBar.eModule.OrteUndGebiete, Nothing, "")

                    If _OrteUndGebiete IsNot Nothing Then
                        _OrteUndGebiete.DisplayType = clsEnums.eOrteDisplayType.Grid

                        _OrteUndGebiete.GUID_SelectedOrt = FormatGUID_Std(NZ(ds.Tables(0).Rows(0).Item("GUID_Ort"), "").ToString)
                    End If

                ' Several hits use the tree view together with the SQL filter and its displayed
                ' WHERE text.
                Case Else
                    '2 und mehr Orte gefunden
                    Select_Modul(ShortcutBar.eModule.OrteUndGebiete, Nothing, "")

                    If _OrteUndGebiete IsNot Nothing Then
                        _OrteUndGebiete.DisplayType = clsEnums.eOrteDisplayType.Tree
                        _OrteUndGebiete.IsShowSQLFilter = True
                        _OrteUndGebiete.FilterText = WhereClause
                        _OrteUndGebiete.SetFilter(Filter)
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Finds the locations a set of files belongs to; sbGUIDs_Ort holds the formatted file GUIDs.
    ''' The filter combines three sources with UNION: locations mapped directly as a file's parent,
    ''' locations of timeline entries mapped as parent, and locations of journal entries mapped as
    ''' parent. Navigation by number of hits then follows _Auswertungen_SearchOrte.
    ''' </summary>
    Private Sub _FileManager_SearchOrte(GUID_Files As List(Of String)) Handles _FileManager.SearchOrte
        Dim ds As DataSet
        Dim sbGUIDs_Ort As New StringBuilder
        Dim WhereClause As String
        Dim Filter As String

        If GUID_Files Is Nothing Then Exit Sub
        If GUID_Files.Count = 0 Then Exit Sub

        For Each GUIDs_File As String In GUID_Files
            If sbGUIDs_Ort.Length > 0 Then sbGUIDs_Ort.Append(",")
            sbGUIDs_Ort.Append(NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(GUIDs_File, _App.Database.OLEDBConnection, ",", True))
        Next

        'Den Filter in die Where-Klausel des SQL-Strings umsetzen
        WhereClause = "WHERE tblGeometrie.GUID_Ort IN (SELECT GUID_Parent FROM tblFilesMapping WHERE GUID_File IN (" & sbGUIDs_Ort.ToString & ")" &
                      " UNION SELECT GUID_Ort FROM tblGeometrieTimeLine WHERE GUID_GeometrieTimeLine IN " &
                      "(SELECT GUID_Parent FROM tblFilesMapping WHERE GUID_File IN (" & sbGUIDs_Ort.ToString & "))" &
                      " UNION SELECT GUID_Ort FROM tblGeometrieJournal WHERE GUID_GeometrieJournal IN " &
                      "(SELECT GUID_Parent FROM tblFilesMapping WHERE GUID_File IN (" & sbGUIDs_Ort.ToString & ")))"
        ' The file list appears three times in the filter, so its length counts three times
        ' against MaxQueryLength.
        Filter = "tblGeometrie.GUID_Ort IN (SELECT GUID_Parent FROM tblFilesMapping WHERE GUID_File IN (" & sbGUIDs_Ort.ToString & ")" &
                      " UNION SELECT GUID_Ort FROM tblGeometrieTimeLine WHERE GUID_GeometrieTimeLine IN " &
                      "(SELECT GUID_Parent FROM tblFilesMapping WHERE GUID_File IN (" & sbGUIDs_Ort.ToString & "))" &
                      " UNION SELECT GUID_Ort FROM tblGeometrieJournal WHERE GUID_GeometrieJournal IN " &
                      "(SELECT GUID_Parent FROM tblFilesMapping WHERE GUID_File IN (" & sbGUIDs_Ort.ToString & ")))"

        If Filter.Length > _App.Database.MaxQueryLength Then

            ZeigeMeldung("Zu viele Dateien ausgewählt",
                         "Die Orte können nicht gefiltert werden, da die Abfrage zu komplex für das Datenbanksystem ist." & vbNewLine &
                         "Bitte reduzieren Sie die Anzahl der ausgewählten Dateien.",
                         Microsoft.Samples.TaskDialogIcon.Warning,
                         Microsoft.Samples.TaskDialogCommonButtons.Ok)

        Else
            'Anzahl der Orte abfragen
            ds = _App.Database.GetDataset("SELECT tblGeometrie.GUID_Ort AS GUID_Ort " &
                                           "FROM tblGeometrie " & WhereClause)
            If ds Is Nothing Then Exit Sub

            Select Case ds.Tables(0).Rows.Count
                Case 0
                    ZeigeMeldung("Keine Orte gefunden",
                                 "Es sind keine Orte vorhanden, denen die ausgewählten Dateien zugeordnet sind.",
                                 Microsoft.Samples.TaskDialogIcon.Information,
                                 Microsoft.Samples.TaskDialogCommonButtons.Ok)

                Case 1
                    Select_Modul(ShortcutBar.eModule.OrteUndGebiete, Nothing, "")

                    If _OrteUndGebiete IsNot Nothing Then
                        _OrteUndGebiete.DisplayType = clsEnums.eOrteDisplayType.Grid

                        _OrteUndGebiete.GUID_SelectedOrt = FormatGUID_Std(NZ(ds.Tables(0).Rows(0).Item("GUID_Ort"), "").ToString)
                    End If

                Case Else
                    '2 und mehr Orte gefunden
                    Select_Modul(ShortcutBar.eModule.OrteUndGebiete, Nothing, "")

                    If _OrteUndGebiete IsNot Nothing Then
                        _OrteUndGebiete.DisplayType = clsEnums.eOrteDisplayType.Tree
                        _OrteUndGebiete.IsShowSQLFilter = True
                        _OrteUndGebiete.FilterText = WhereClause
                        _OrteUndGebiete.SetFilter(Filter)
                    End If

            End Select
        End If
    End Sub
    ''' <summary>
    ''' Opens the file edit dialog modally for the given files. _EditDataFile is held in a field so
    ''' that its DataSaved event reaches _EditDataFile_DataSaved while the dialog is open. After the
    ''' dialog closes, the form is disposed and the field is set to Nothing, which also detaches
    ''' that event handler.
    ''' </summary>
    Private Sub _FileManager_EditFiles(GUID_Files As List(Of String)) Handles _FileManager.EditFiles
        _EditDataFile = New frmEditDataFile
        With _EditDataFile
            .Application = _App
            .GUIDs_File = GUID_Files
            ' The cursor is reset before ShowDialog blocks, so the dialog does not appear under a
            ' wait cursor.
            Cursor.Current = Cursors.Default
            .ShowDialog(Me)
        End With

        _EditDataFile?.Dispose()
        _EditDataFile = Nothing
    End Sub

    ''' <summary>
    ''' Reloads the file manager after each save in the edit dialog, so the changes are already
    ''' visible when the dialog closes.
    ''' </summary>
    Private Sub _EditDataFile_DataSaved() Handles _EditDataFile.DataSaved
        _FileManager?.RefreshData(True)
    End Sub

    ''' <summary>
    ''' Filters the Beobachtungen list to the locations in a pipe-separated GUID string; the event
    ''' comes from the list, the locations module and the regions module. Instead of using an IN
    ''' list, the GUIDs are written into the filter table named by FilterTableOrte, and the list is
    ''' filtered on Flag_Filter_Ort=1. For Access, MySQL and MariaDB the handler returns before
    ''' doing anything.
    ''' </summary>
    Private Sub _OrteUndGebiete_SearchBeobachtungen(GUID_Orte As String) Handles _Liste.SearchBeobachtungen, _OrteUndGebiete.SearchBeobachtungen, _Regionen.SearchBeobachtungen
        Dim SQLFilter As String
        Dim SQLFilter2 As String
        Dim sGUID_Ort As String

        Select Case _App.Database.DBMS
            Case Enums.eDBMS.Access, Enums.eDBMS.MySQL, Enums.eDBMS.MariaDB
                ' This return happens before the wait cursor is set, so nothing needs to be reset.
                Exit Sub
            Case Else
                'hier wird der Filter in der Datenbank über eine Tabelle vorgenommen
        End Select

        SQLFilter = "WHERE Flag_Filter_Ort=1"
        SQLFilter2 = "Flag_Filter_Ort=1"

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()
        Try

            ' An empty string leaves the filter table and the list untouched; only the cursor is
            ' toggled.
            If GUID_Orte <> "" Then

                'Als erster Schritt sind alle Orte zu löschen, die bislang markiert sind
                _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection,
                                               "DELETE FROM " & _App.Database.FilterTableOrte, 0, Nothing, True)

                ' OrteInListenBilden removes empty and duplicate GUIDs and splits the rest into
                ' comma lists. Each list becomes one INSERT ... SELECT, which copies only GUIDs
                ' that exist in tblGeometrie. For "a|b|a", a single INSERT runs with the list for
                ' a and b.
                For Each sGUID_Ort In OrteInListenBilden(Split(GUID_Orte, "|"))

                    _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection,
                                                "INSERT INTO " & _App.Database.FilterTableOrte & " (GUID_Ort,Flag_Filter) " &
                                                "SELECT GUID_Ort," & CStr(FormatBoolean(True, _App.Database.OLEDBConnection)) & " " &
                                                "FROM tblGeometrie WHERE GUID_Ort IN (" & sGUID_Ort & ")", 0, Nothing, True)
                Next

                ' If the module switch fails, the handler exits. The Finally block still restores
                ' the cursor, but the filter table keeps the rows just inserted.
                If Not StoreAndSelect_Modul(ShortcutBar.eModule.Datensaetze_Kategorien) Then Exit Sub

                If _Liste IsNot Nothing Then
                    _Liste.IsShowSQLFilter = True
                    _Liste.FilterText = SQLFilter
                    ' The text shown to the user and the filter passed to SetFilter differ only in
                    ' the WHERE keyword.
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Filter, SQLFilter2, "", "", False)
                End If
            End If
        Finally
            Me.Cursor = Cursors.Default
            Me.UseWaitCursor = False
        End Try
        ' DoEvents runs after the Finally block, so it is skipped when an exception leaves the
        ' handler.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Gibt die Datensätze unter Berücksichtigung der Limitierung für ein IN-Statement zurück
    ''' </summary>
    Private Function OrteInListenBilden(GUIDs As IEnumerable(Of String)) As List(Of String)
        ' Each returned string is a comma list of formatted GUIDs, ready for an IN (...) clause. A
        ' new list starts when the current one holds 1000 GUIDs, or when adding a comma and the
        ' next GUID would exceed MaxQueryLength. That limit is measured on the list alone, not on
        ' the surrounding statement. With 2500 distinct GUIDs and the length limit never reached,
        ' the result holds three lists of 1000, 1000 and 500 entries. Input of Nothing, or of only
        ' empty GUIDs, returns an empty list.
        Dim ListeOrtGUIDs As New List(Of String)
        Dim sbAbfrage As New System.Text.StringBuilder
        Dim hsOrte As New HashSet(Of String)
        Dim iOrtCounter As Integer = 0
        Dim sGUID As String

        If GUIDs Is Nothing Then Return ListeOrtGUIDs

        For Each sOrt As String In GUIDs
            If sOrt Is Nothing OrElse GUID_Empty(sOrt) Then Continue For
            ' Duplicates are detected on the standard GUID format, so the same GUID written in
            ' different forms is added only once; HashSet.Add returns False for a repeat.
            If Not hsOrte.Add(FormatGUID_Std(sOrt)) Then Continue For

            sGUID = FormatGUID(sOrt, _App.Database.OLEDBConnection, ",", True)

            ' The split test runs only when the current list already has entries, so the first
            ' GUID of a list is appended even if it alone exceeds the length limit.
            If iOrtCounter > 0 Then
                If iOrtCounter >= 1000 OrElse sbAbfrage.Length + 1 + sGUID.Length > _App.Database.MaxQueryLength Then
                    'das aktuelle SQL-Statement kann nicht mehr erweitert werden -> neues Statement erzeugen
                    ListeOrtGUIDs.Add(sbAbfrage.ToString)
                    sbAbfrage.Clear()
                    iOrtCounter = 0
                End If
            End If

            If iOrtCounter > 0 Then sbAbfrage.Append(",")
            sbAbfrage.Append(sGUID)
            iOrtCounter += 1
        Next
        ' The last, partly filled list is added here; the counter check keeps an empty string out
        ' of the result.
        If iOrtCounter > 0 Then
            ListeOrtGUIDs.Add(sbAbfrage.ToString)
        End If
        Return ListeOrtGUIDs
    End Function

    ''' <summary>
    ''' Changes to the locations module's data, display type, selection or buttons all lead to the
    ''' same refresh of the ribbon buttons and the status bar.
    ''' </summary>
    Private Sub _OrteUndGebiete_DatasetChanged() Handles _OrteUndGebiete.DatasetChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    Private Sub _OrteUndGebiete_DisplayTypeChanged() Handles _OrteUndGebiete.DisplayTypeChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    Private Sub _OrteUndGebiete_OrtSelected(GUID_Ort As String) Handles _OrteUndGebiete.OrtSelected
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    Private Sub _OrteUndGebiete_RefreshButtons() Handles _OrteUndGebiete.RefreshButtons
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    Private Sub _OrteUndGebiete_SelectionChanged() Handles _OrteUndGebiete.SelectionChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    ''' <summary>
    ''' StoreAndSelect_Modul must succeed before the map module is used. The layer caption comes
    ''' from the locations module and is Nothing when that module does not exist.
    ''' </summary>
    Private Sub _Liste_ShowInMapView(ItemsKey As String) Handles _Liste.ShowInMapView
        'Zuerst zum Modul Kartenansicht wechseln
        If StoreAndSelect_Modul(ShortcutBar.eModule.WebTileKarte) Then

            If _WebTileKarte IsNot Nothing Then
                _WebTileKarte.Add_Orte(ItemsKey, _OrteUndGebiete?.Caption)
                _WebTileKarte.RefreshMap()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the list variant, except that the raising module supplies the layer caption.
    ''' </summary>
    Private Sub _OrteUndGebiete_ShowInMapView(ItemsKey As String, LayerCaption As String) Handles _OrteUndGebiete.ShowInMapView
        'Zuerst zum Modul Kartenansicht wechseln
        If StoreAndSelect_Modul(ShortcutBar.eModule.WebTileKarte) Then

            If _WebTileKarte IsNot Nothing Then
                _WebTileKarte.Add_Orte(ItemsKey, LayerCaption)
                _WebTileKarte.RefreshMap()
            End If
        End If
    End Sub

    Private Sub _Regionen_SelectionChanged() Handles _Regionen.SelectionChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    Private Sub _WebTileKarte_CloseProgress() Handles _WebTileKarte.CloseProgress
        CloseProgressBar()
    End Sub

    Private Sub _WebTileKarte_RefreshButtons() Handles _WebTileKarte.RefreshButtons
        RefreshButtons()
    End Sub

    ''' <summary>
    ''' Unlike the map's button handler, this one also refreshes the status bar, before the buttons.
    ''' </summary>
    Private Sub _Etiketten_RefreshButtons() Handles _Etiketten.RefreshButtons
        RefreshStatusBar("")
        RefreshButtons()
    End Sub

    ''' <summary>
    ''' The wait bar is closed before the progress bar is created, and StartWait closes the progress
    ''' bar before showing the wait bar, so these handlers never leave both indicators open. The
    ''' Single bounds are converted to Integer with CInt, which rounds.
    ''' </summary>
    Private Sub _WebTileKarte_StartProgress(nMin As Single, nMax As Single, sArbeitsgang As String, IsCancelEnabled As Boolean) Handles _WebTileKarte.StartProgress
        CloseWaitBar()
        InitProgress(False, _App.Version.AppTitle, CInt(nMin), CInt(nMax), 0, 1, False, sArbeitsgang, False, 0, 100, 1, False,
                     IsCancelEnabled, "Möchten Sie das Zeichnen der Karte abbrechen?", _NewProgress)
    End Sub

    ''' <summary>
    ''' Cancellation is checked on each step. Once the user has requested it, the request is passed
    ''' on by setting CancelImport on the map module; the progress bar itself is not closed here.
    ''' </summary>
    Private Sub _WebTileKarte_ProgressStep() Handles _WebTileKarte.ProgressStep
        _ProgressBar?.PerformStep()
        If _ProgressBar IsNot Nothing AndAlso _ProgressBar.IsCancelRequested Then
            If _WebTileKarte IsNot Nothing Then
                _WebTileKarte.CancelImport = True
            End If
        End If
    End Sub

    Private Sub _WebTileKarte_StartWait(sArbeitsgang As String) Handles _WebTileKarte.StartWait
        CloseProgressBar()
        ShowWaitBar(sArbeitsgang)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub _WebTileKarte_EndWait() Handles _WebTileKarte.EndWait
        CloseWaitBar()
    End Sub

    Private Sub _WebTileKarte_EditOrt(GUID_Ort As String) Handles _WebTileKarte.EditOrt
        EditOrtIntern(GUID_Ort)
    End Sub

    ''' <summary>
    ''' All three map requests go to ShowPointInMap with the same fixed trailing arguments. Only the
    ''' list passes a location GUID as well; the other two pass empty strings.
    ''' </summary>
    Private Sub _Karte_ShowInMap(GUID_Daten As String) Handles _Karte.ShowInMap
        ShowPointInMap("", "", GUID_Daten, 0, 0, 4326, False)
    End Sub

    Private Sub _WebTileKarte_ShowInMap(GUID_Daten As String) Handles _WebTileKarte.ShowInMap
        ShowPointInMap("", "", GUID_Daten, 0, 0, 4326, False)
    End Sub

    Private Sub _Liste_ShowInMap(GUID_Daten As String, GUID_Ort As String) Handles _Liste.ShowInMap
        ShowPointInMap(GUID_Ort, "", GUID_Daten, 0, 0, 4326, False)
    End Sub


End Class
