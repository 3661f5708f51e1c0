' Imports habitat-type monitoring data from an external database file into the application's own
' location and assessment records, all tagged with one import record. It first checks that the
' parameter table has the needed columns and builds a map from subsystem species IDs to species
' codes. Pass one walks the yearly output rows, finds or creates one location per monitoring ID,
' sets its details and stores remark and area assessments. It also fills dctVorkommen, which pass
' two uses to collect each location's mapping dates into one assessment. Pass three, which depends
' on the same map, writes one assessment per rated parameter with linked species. The import
' record is marked committed only when all three passes finish; an early exit or an exception
' leaves it uncommitted.
Imports System.Text
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports Microsoft.Samples

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm
#Region "Extensions"
    ''' <summary>
    ''' Daten für das FFH-Monitoring unter LRT importieren
    ''' </summary>
    Private Sub Ext_FFHBW_ImportDataLRT()

        ' Reused across the passes: pass one reads it from tblFFHLRT by code, pass two from the
        ' location record, and pass three directly from the source row.
        Dim ID_LRT As Integer

        Dim strFilenameMDBAccess As String = ""
        Dim strTable_LRT_AUSGABE_PARAMETERDATEN As String = ""
        Dim strTable_AUSGABE_JAHRESDATEN As String = ""
        Dim strTable_LRT_DATEN_LRT As String = ""
        Dim strTable_BFN_REF_UNTERSFL_LRT As String = ""
        Dim strTable_LRT_DATEN_LRT_KARTIERDAT As String = ""
        Dim strTable_LRT_DATEN_LRT_ARTEN As String = ""
        Dim strGUID_FFHBerichtszeitraum As String = ""
        Dim myMDBAccess As Object
        Dim dst As DataSet
        Dim dstTemp As DataSet
        Dim tblLRTArten As DataTable = Nothing
        Dim tblLRTArtenTemp As DataTable = Nothing
        Dim rows() As DataRow

        Dim Landes_ID_Monitoring As String = ""
        Dim ID_Monitoring As String

        Dim ID_Ausgabe As String
        Dim Landes_IDAusgabe As String
        Dim GK_Rechtswert As Integer
        Dim GK_Hochwert As Integer
        Dim Erloschen As Integer
        Dim ID_Lage As Integer

        Dim GUID_Ort As String = ""
        Dim ID_KBSLRT As Integer
        Dim ID_Ausgabe_Param_Art As Integer
        Dim LRTFläche As Integer
        Dim Bemerkung_Text As String = ""
        Dim Ersatzfläche As String = ""
        Dim Taxon As String
        Dim TaxonTyp As String
        Dim Code As String

        Dim im1 As clsImport
        Dim Ort As clsOrt
        Dim FFHLRTBew As clsFFHLRTBewertung
        Dim KBSLRTItem As clsFFHKBSLRTItem
        ' Maps each monitoring ID to the GUID of its location. Only pass one adds to it, and the
        ' first occurrence of an ID wins. Passes two and three find locations only through this
        ' map, so pass one must run first.
        Dim dctVorkommen As New Dictionary(Of String, String)
        ' Holds the distinct mapping dates of the monitoring ID currently being grouped in pass
        ' two.
        Dim sbRows As New StringBuilder

        ' Source file, source table names and the parent location GUID are fixed values, so
        ' changing the source means editing these assignments.
        strFilenameMDBAccess = "D:\Temp\BaWÜ_LRT-Monitoringdaten_Berichtszeitraum5_ORACLE_Export.mdb"
        strTable_LRT_AUSGABE_PARAMETERDATEN = "BFN_LRT_AUSGABE_PARAMETERDATEN"
        strTable_AUSGABE_JAHRESDATEN = "BFN_LRT_AUSGABE_JAHRESDATEN"
        strTable_LRT_DATEN_LRT = "BFN_LRT_DATEN_LRT"
        strTable_BFN_REF_UNTERSFL_LRT = "BFN_REF_UNTERSFL_LRT"
        strTable_LRT_DATEN_LRT_KARTIERDAT = "BFN_LRT_DATEN_LRT_KARTIERDAT"
        strTable_LRT_DATEN_LRT_ARTEN = "BFN_LRT_DATEN_LRT_ARTEN"
        strGUID_FFHBerichtszeitraum = "{38065D0E-249A-4B99-A067-E5035BC4A852}"

        ' One connection object is opened here and used for every lookup against the source file
        ' below.
        myMDBAccess = _App.NetObjects.Access.ConnectDataBase_File(strFilenameMDBAccess, "", False, False)

        ' These checks run before the import record is stored, so a missing column ends the
        ' routine without writing anything.
        If Not _App.NetObjects.Access.ExistField(myMDBAccess, strTable_LRT_AUSGABE_PARAMETERDATEN, "ID_Bewertung", Nothing) Then
            ZeigeMeldung("Feld fehlt", "Das Feld [ID_Bewertung] ist nicht vorhanden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        If Not _App.NetObjects.Access.ExistField(myMDBAccess, strTable_LRT_AUSGABE_PARAMETERDATEN, "ID_KBSLRT", Nothing) Then
            ZeigeMeldung("Feld fehlt", "Das Feld [ID_KBSLRT] ist nicht vorhanden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        If Not _App.NetObjects.Access.ExistField(myMDBAccess, strTable_LRT_AUSGABE_PARAMETERDATEN, "ID_LRT", Nothing) Then
            ZeigeMeldung("Feld fehlt", "Das Feld [ID_LRT] ist nicht vorhanden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        ' Keys are trimmed, upper-cased subsystem species IDs and values are upper-cased species
        ' codes. Duplicate keys are skipped, so the first row returned wins. Pass three uses it to
        ' translate composed species codes.
        Dim dctTaxa As New Dictionary(Of String, String)

        tblLRTArtenTemp = _App.Database.GetDataset("SELECT tblArtenIDMapping.ID_Art_SubSystem AS ID_Art_SubSystem, tblArten.BfN_Code AS BfN_Code FROM tblArtenIDMapping INNER JOIN tblArten ON tblArtenIDMapping.ID_Art = tblArten.ID_Art and tblArtenIDMapping.ID_SubSystem =" & 12).Tables(0)
        For Each row1 As DataRow In tblLRTArtenTemp.Rows
            If dctTaxa.ContainsKey(NZ(row1("ID_Art_SubSystem"), "").ToString.Trim.ToUpper) Then
                Continue For
            End If

            dctTaxa.Add(NZ(row1("ID_Art_SubSystem"), "").ToString.Trim.ToUpper, NZ(row1("BfN_Code"), "").ToString.Trim.ToUpper)
        Next

        ' Everything that writes data runs inside this block. An exception shows its message, and
        ' the import record then never receives Flag_Commit.
        Try
            ' The import record is stored first so that its GUID_Import exists to stamp every
            ' location and assessment created below.
            im1 = New clsImport(_App)
            With im1
                .FileName = strFilenameMDBAccess
                .ID_Importtyp = 36
                .DateImport = Now
                .Store()
            End With

            dst = _App.NetObjects.Access.GetDataSet(myMDBAccess, "SELECT * FROM " & strTable_AUSGABE_JAHRESDATEN & " ORDER BY LRT, ID", 0, False, Nothing, True, 0)
            For Each row As DataRow In dst.Tables(0).Rows

                ID_Monitoring = ""
                LRTFläche = 0

                ' Asterisks are removed before the code lookup, so "*1234" is looked up as "1234".
                Landes_ID_Monitoring = NZ(row("LRT"), "").ToString.Replace("*", "")
                ID_LRT = NZ(_App.Database.DLookup("ID_LRT", "tblFFHLRT", "CodeFFH='" & Landes_ID_Monitoring.Trim.Replace("'", "''") & "'"), 0)

                ' An unknown habitat code ends the whole routine. Records already stored stay in
                ' place, and the import stays uncommitted.
                If ID_LRT = 0 Then
                    ZeigeMeldung("Lebensraumtyp nicht gefunden", "Der Lebensraumtyp »" & Landes_ID_Monitoring.Trim & "« ist in tblFFHLRT nicht vorhanden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                    Exit Sub
                End If

                ID_Ausgabe = NZ(row("ID"), "")
                Landes_IDAusgabe = NZ(row("Landes-ID"), "")
                Bemerkung_Text = NZ(row("Bemerkungen"), "").ToString.Trim

                ' The monitoring ID and the area both come from the same table by Landes-ID. A
                ' missing row gives "" and 0 respectively.
                ID_Monitoring = NZ(_App.NetObjects.Access.DLookup(myMDBAccess, "ID", strTable_LRT_DATEN_LRT, "[Landes-ID]='" & Landes_IDAusgabe.Replace("'", "''") & "'", 0, Nothing, True), "")
                LRTFläche = NZ(_App.NetObjects.Access.DLookup(myMDBAccess, "LRTGroesse", strTable_LRT_DATEN_LRT, "[Landes-ID]='" & Landes_IDAusgabe.Replace("'", "''") & "'", 0, Nothing, True), 0)
                dstTemp = _App.NetObjects.Access.GetDataSet(myMDBAccess, "SELECT * FROM " & strTable_BFN_REF_UNTERSFL_LRT & " WHERE ID='" & ID_Monitoring.Replace("'", "''") & "'", 0, False, Nothing, False, 0)
                ' Rows without a reference row are skipped completely: no location and no
                ' dctVorkommen entry. Pass two then ignores that ID, while pass three aborts on
                ' it.
                If dstTemp Is Nothing OrElse dstTemp.Tables.Count = 0 Then Continue For
                If dstTemp.Tables(0).Rows.Count = 0 Then Continue For

                GK_Rechtswert = NZ(dstTemp.Tables(0).Rows(0).Item("GK-Rechtswert"), 0)
                GK_Hochwert = NZ(dstTemp.Tables(0).Rows(0).Item("GK-Hochwert"), 0)
                Erloschen = NZ(dstTemp.Tables(0).Rows(0).Item("Erloschen"), 0)
                ID_Lage = NZ(dstTemp.Tables(0).Rows(0).Item("Lage"), 0)

                ' An existing location is found by its BfN monitoring ID, so a repeated import
                ' updates that location instead of creating a second one.
                GUID_Ort = NZ(_App.Database.DLookup("GUID_Ort", "tblGeometrie", "ID_Ort_FFH_BfN='" & ID_Monitoring.Replace("'", "''") & "'"), "").ToString

                If GUID_Ort.Trim = "" Then
                    Ort = New clsOrt(_App, "", False)

                    With Ort
                        .GUID_Parent = strGUID_FFHBerichtszeitraum
                        .Ortsbezeichnung = ID_Monitoring
                        .Synonyme = ID_Ausgabe
                        .Nummer = Landes_IDAusgabe
                        .ID_Ort_FFH_BfN = ID_Monitoring
                        .ID_Ort_FFH_Land = Landes_IDAusgabe
                        .GUID_Import = im1.GUID_Import
                        .ID_LRT_FFH_BfN = ID_LRT
                        .Flag_FFHZeitraum_5 = True

                        ' Coordinates are set only when both are positive, because NZ turns a
                        ' missing value into 0.
                        If GK_Rechtswert > 0 AndAlso GK_Hochwert > 0 Then .SetNewOrt(GK_Rechtswert, GK_Hochwert, 25832, Nothing)

                        ' The new location is stored, given its type mapping and stored again, and
                        ' only then is its GUID_Ort taken for the map and the assessments.
                        .Store(False)

                    End With

                    Ort.Mapping_ID_Ortstyp_Add(14)
                    Ort.Store(False)
                    GUID_Ort = Ort.GUID_Ort

                Else
                    Ort = New clsOrt(_App, GUID_Ort, False)
                End If

                ' Both sides are upper-cased, so the comparison ignores case. Any other text
                ' leaves ID_LageFFHGebiet as it was.
                Select Case NZ(row("Ortsbezug"), "").ToString.Trim.ToUpper
                    Case "Fläche liegt ganz innerhalb FFH-Gebiet".ToUpper
                        Ort.ID_LageFFHGebiet = 1
                    Case "Fläche liegt teilweise innerhalb FFH-Gebiet".ToUpper
                        Ort.ID_LageFFHGebiet = 2
                    Case "Fläche liegt außerhalb FFH-Gebiet".ToUpper
                        Ort.ID_LageFFHGebiet = 3
                End Select

                ' The detail is deleted when the flag is not set, so a location that is imported
                ' again loses a value the source no longer has.
                If Erloschen <> 0 Then
                    Ort.Details.Add(87, "1", 0)
                Else
                    Ort.Details.Delete(87)
                End If

                ' Only a value that parses as a date is kept, and it is stored as text in
                ' dd.MM.yyyy form; otherwise the detail is removed.
                If IsDate(NZ(dstTemp.Tables(0).Rows(0).Item("Verlustzeitpunkt"), "")) Then
                    Ort.Details.Add(86, CDate(NZ(dstTemp.Tables(0).Rows(0).Item("Verlustzeitpunkt"), "")).ToString("dd.MM.yyyy"), 0)
                Else
                    Ort.Details.Delete(86)
                End If

                ' The replacement area is resolved in two hops: the yearly-data ID gives a
                ' Landes-ID, and that Landes-ID gives the monitoring ID. Detail 85 is added only
                ' when both hops return a value; unlike 86 and 87, it is never deleted here.
                Ersatzfläche = NZ(row("Ersatzfläche"), "").ToString.Trim

                If Ersatzfläche.Trim <> "" Then

                    Ersatzfläche = CStr(_App.NetObjects.Access.DLookup(myMDBAccess, "[Landes-ID]", strTable_AUSGABE_JAHRESDATEN, "ID='" & Ersatzfläche.Trim.Replace("'", "''") & "'", 0, Nothing, True))

                    If Ersatzfläche.Trim <> "" Then
                        Ersatzfläche = CStr(_App.NetObjects.Access.DLookup(myMDBAccess, "ID", strTable_LRT_DATEN_LRT, "[Landes-ID]='" & Ersatzfläche.Replace("'", "''") & "'", 0, Nothing, True))

                        If Ersatzfläche.Trim <> "" Then
                            Ort.Details.Add(85, Ersatzfläche.Trim.ToUpper, 0)
                        End If
                    End If
                End If

                Ort.Store(False)

                ' This check comes after Ort.Store, so a repeated monitoring ID still updates the
                ' location's details but adds no further remark or area assessments.
                If dctVorkommen.ContainsKey(ID_Monitoring) Then Continue For
                dctVorkommen.Add(ID_Monitoring, GUID_Ort)

                If Bemerkung_Text.Trim <> "" Then
                    FFHLRTBew = New clsFFHLRTBewertung(_App, "")

                    With FFHLRTBew
                        .ID_KBSLRT = _App.NetObjects.Functions.GetIDKBSLRT(eKBSLRTGruppe.Bemerkungen)
                        .ID_LRT = ID_LRT
                        .GUID_Import = im1.GUID_Import
                        .GUID_Ort = GUID_Ort
                        .Wert_String = Bemerkung_Text.Trim
                        ' Every assessment written in this pass uses the same fixed year.
                        .Jahr = 2023
                        .Store()
                    End With
                End If

                ' An area of 0, which also covers a missing area, writes no area assessment.
                If LRTFläche > 0 Then
                    FFHLRTBew = New clsFFHLRTBewertung(_App, "")

                    With FFHLRTBew
                        .ID_KBSLRT = _App.NetObjects.Functions.GetIDKBSLRT(eKBSLRTGruppe.LRTFläche)
                        .ID_LRT = ID_LRT
                        .GUID_Import = im1.GUID_Import
                        .GUID_Ort = GUID_Ort
                        .Wert_Double = LRTFläche
                        .Jahr = 2023
                        .Store()
                    End With
                End If

            Next

            ' Cleared so that the first row of the next loop starts a new group.
            ID_Monitoring = ""

            ' The ORDER BY on ID is required, because grouping below detects a new location only
            ' when the ID changes. Rows of one ID must therefore be consecutive.
            dstTemp = _App.NetObjects.Access.GetDataSet(myMDBAccess, "SELECT * FROM " & strTable_LRT_DATEN_LRT_KARTIERDAT & " WHERE Berichtszeitraum=5 ORDER BY ID,KartierDat", 0, False, Nothing, True, 0)
            For Each rowLRTKart As DataRow In dstTemp.Tables(0).Rows
                ' A change of ID first flushes the previous group as one assessment, using the
                ' ID_LRT and GUID_Ort set when that group started.
                If CStr(NZ(rowLRTKart("ID"), "")) <> ID_Monitoring Then

                    If ID_Monitoring.Trim <> "" Then
                        FFHLRTBew = New clsFFHLRTBewertung(_App, "")

                        With FFHLRTBew
                            .ID_KBSLRT = _App.NetObjects.Functions.GetIDKBSLRT(eKBSLRTGruppe.LetzteKartierungAllgemein)
                            .ID_LRT = ID_LRT
                            .GUID_Import = im1.GUID_Import
                            .GUID_Ort = GUID_Ort
                            .Wert_String = sbRows.ToString
                            .Jahr = 2023
                            .Store()
                        End With
                    End If

                    sbRows.Clear()
                    ID_Monitoring = NZ(rowLRTKart("ID"), "")

                    ' IDs that pass one did not create are skipped. ID_Monitoring is cleared so
                    ' that no flush follows, and each further row of that ID repeats this skip, so
                    ' its dates are never collected.
                    If Not dctVorkommen.ContainsKey(ID_Monitoring) Then
                        ID_Monitoring = ""
                        Continue For
                    End If

                    GUID_Ort = dctVorkommen(ID_Monitoring)
                    ' The habitat type is taken from the stored location, not from the source row.
                    ID_LRT = NZ(_App.Database.DLookup("ID_LRT_FFH_BfN", "tblGeometrie", "GUID_Ort=" & FormatGUID(GUID_Ort, _App.Database.OLEDBConnection, ",", True)), 0)
                End If

                ' Duplicates are removed by a substring test on the list built so far. Two rows
                ' with the same day plus one other row give two dates joined by ", ".
                If Not sbRows.ToString.Contains(CDate(NZ(rowLRTKart("KartierDat"), "")).ToString("dd.MM.yyyy")) Then
                    If sbRows.Length > 0 Then sbRows.Append(", ")
                    sbRows.Append(CDate(NZ(rowLRTKart("KartierDat"), "")).ToString("dd.MM.yyyy"))
                End If

            Next

            ' The last group is flushed here, because inside the loop a flush happens only when
            ' the ID changes.
            If ID_Monitoring.Trim <> "" Then
                FFHLRTBew = New clsFFHLRTBewertung(_App, "")

                With FFHLRTBew
                    .ID_KBSLRT = _App.NetObjects.Functions.GetIDKBSLRT(eKBSLRTGruppe.LetzteKartierungAllgemein)
                    .ID_LRT = ID_LRT
                    .GUID_Import = im1.GUID_Import
                    .GUID_Ort = GUID_Ort
                    .Wert_String = sbRows.ToString
                    .Jahr = 2023
                    .Store()
                End With
            End If

            ' Only parameter rows that have a rating or a reason are read, sorted by habitat type
            ' and parameter item.
            dst = _App.NetObjects.Access.GetDataSet(myMDBAccess, "SELECT * FROM " & strTable_LRT_AUSGABE_PARAMETERDATEN & " WHERE (NOT [Einzelbewertung Parameter] IS NULL OR NOT [Begründung Einzelbewertung] IS NULL) ORDER BY ID_LRT, ID_KBSLRT", 0, False, Nothing, True, 0)
            For Each row As DataRow In dst.Tables(0).Rows

                ID_LRT = NZ(row("ID_LRT"), 0)
                ID_KBSLRT = NZ(row("ID_KBSLRT"), 0)
                ID_Ausgabe = NZ(row("ID"), "")
                ID_Ausgabe_Param_Art = NZ(row("ID Bewertungsparameter"), 0)

                ' A row without an item ID is skipped.
                If ID_KBSLRT = 0 Then Continue For
                dstTemp = _App.NetObjects.Access.GetDataSet(myMDBAccess, "SELECT * FROM " & strTable_AUSGABE_JAHRESDATEN & " WHERE ID='" & ID_Ausgabe.Replace("'", "''") & "'", 0, False, Nothing, True, 0)

                ' Resolves the monitoring ID through the same chain as pass one: output ID to
                ' Landes-ID, then Landes-ID to monitoring ID.
                Landes_IDAusgabe = NZ(dstTemp.Tables(0).Rows(0).Item("Landes-ID"), "")
                ID_Monitoring = CStr(_App.NetObjects.Access.DLookup(myMDBAccess, "ID", strTable_LRT_DATEN_LRT, "[Landes-ID]='" & Landes_IDAusgabe.Replace("'", "''") & "'", 0, Nothing, True))

                ' A location that pass one did not create ends the whole routine and leaves the
                ' import uncommitted.
                If Not dctVorkommen.ContainsKey(ID_Monitoring) Then
                    ZeigeMeldung("Ort nicht gefunden", "Der Ort mit der ID »" & ID_Monitoring & "« wurde nicht gefunden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                    Exit Sub
                Else
                    GUID_Ort = dctVorkommen(ID_Monitoring)
                End If

                FFHLRTBew = New clsFFHLRTBewertung(_App, "")

                With FFHLRTBew
                    .ID_KBSLRT = ID_KBSLRT
                    .ID_LRT = ID_LRT
                    .GUID_Import = im1.GUID_Import
                    .GUID_Ort = GUID_Ort
                    ' The reason text goes into both Wert and the expert reason.
                    .Wert = NZ(row("Begründung Einzelbewertung"), "")
                    .Gutachterlich_Begruendung = NZ(row("Begründung Einzelbewertung"), "")
                End With

                ' The reporting period sets the year. Any other value skips the row, and the
                ' object built above is then never stored.
                Select Case CInt(NZ(row("Berichtszeitraum"), 0))
                    Case 5
                        FFHLRTBew.Jahr = 2023
                    Case 6
                        FFHLRTBew.Jahr = 2029
                    Case Else
                        Continue For
                End Select

                ' Letters A, B and C become 1, 2 and 3. Any other value leaves the property as the
                ' new object set it.
                Select Case NZ(row("Einzelbewertung Parameter"), "").ToString.Trim.ToUpper
                    Case "A"
                        FFHLRTBew.Bewertung_Gutachterlich = 1
                    Case "B"
                        FFHLRTBew.Bewertung_Gutachterlich = 2
                    Case "C"
                        FFHLRTBew.Bewertung_Gutachterlich = 3
                End Select

                Select Case NZ(row("automatisierte Einzelbewertung"), "").ToString.Trim.ToUpper
                    Case "A"
                        FFHLRTBew.Bewertung = 1
                    Case "B"
                        FFHLRTBew.Bewertung = 2
                    Case "C"
                        FFHLRTBew.Bewertung = 3
                End Select

                ' The item's data type decides which value property receives the measured value. A
                ' non-numeric value is ignored, and the multi-select types receive no value.
                KBSLRTItem = New clsFFHKBSLRTItem(_App, ID_KBSLRT)

                Select Case KBSLRTItem.ID_DataType
                    Case eFFHDataType.TDouble, eFFHDataType.KBSLRTDoubleDropDown, eFFHDataType.KBSLRTDoubleSlider
                        If IsNumber(NZ(row("Messwert Parameter"), "")) Then FFHLRTBew.Wert_Double = NZ(row("Messwert Parameter"), "")
                    Case eFFHDataType.TLong, eFFHDataType.KBSLRTIntegerDropDown, eFFHDataType.KBSLRTIntegerSlider
                        If IsNumber(NZ(row("Messwert Parameter"), "")) Then FFHLRTBew.Wert_Long = NZ(row("Messwert Parameter"), "")
                    Case eFFHDataType.TTinyInt, eFFHDataType.KBSLRTTinyIntDropDown, eFFHDataType.KBSLRTTinyIntSlider
                        If IsNumber(NZ(row("Messwert Parameter"), "")) Then FFHLRTBew.Wert_Double = NZ(row("Messwert Parameter"), "")
                    Case eFFHDataType.KBSLRTMultiIDDropDown
                    Case eFFHDataType.KBSLRTMultiSelectEdit

                End Select

                ' Species are linked only when the item has a species list and the row names a
                ' parameter.
                If KBSLRTItem.ID_LRTArtenliste > 0 AndAlso ID_Ausgabe_Param_Art > 0 Then

                    ' The table from the previous row is disposed before it is replaced.
                    If tblLRTArten IsNot Nothing Then
                        tblLRTArten.Dispose()
                    End If
                    tblLRTArten = Nothing

                    tblLRTArten = Application.NetObjects.Functions.GetFFHLRTArten(Application, KBSLRTItem.ID_LRT, KBSLRTItem.ID_LRTArtenliste, 2023, eBundeslaender.BadenWuerttemberg, eBioGeogrRegion.Kontinental, "")
                    dstTemp = _App.NetObjects.Access.GetDataSet(myMDBAccess, "SELECT * FROM " & strTable_LRT_DATEN_LRT_ARTEN & " WHERE Berichtszeitraum=5 AND ID='" & ID_Monitoring.Replace("'", "''") & "' AND Param_ID=" & CStr(ID_Ausgabe_Param_Art), 0, False, Nothing, True, 0)

                    For Each rowArt As DataRow In dstTemp.Tables(0).Rows

                        Taxon = NZ(rowArt.Item("Art"), "")
                        TaxonTyp = NZ(rowArt.Item("TaxTyp"), "")

                        ' The taxon type is padded so the underscore lands in the same place:
                        ' three characters get one space and two get three, so type "AB" with
                        ' taxon "x" becomes "AB   _X". Other lengths get no padding.
                        Select Case TaxonTyp.Trim.Length
                            Case 3
                                Code = TaxonTyp.Trim.ToUpper & " _" & Taxon.Trim.ToUpper
                            Case 2
                                Code = TaxonTyp.Trim.ToUpper & "   _" & Taxon.Trim.ToUpper
                            Case Else
                                Code = TaxonTyp.Trim.ToUpper & "_" & Taxon.Trim.ToUpper
                        End Select

                        ' A code found in dctTaxa is replaced by its mapped species code;
                        ' otherwise the composed code is searched as it is.
                        If dctTaxa.ContainsKey(Code) Then Code = dctTaxa(Code)

                        ' Only the first matching species is linked. No match means that species
                        ' is silently left out.
                        rows = tblLRTArten.Select("BfN_Code='" & Code.Replace("'", "''") & "'")
                        If rows.Length > 0 Then
                            FFHLRTBew.Mapping_Arten_Add(NZ(rows(0)("ID_LRTArt"), 0))
                        End If
                    Next

                End If

                ' The assessment is stored, the location's assessments are checked for this
                ' habitat type, and then the object is reloaded, so the comparison below works on
                ' the state stored after the check.
                FFHLRTBew.Store()
                Application.NetObjects.Functions.CheckFFHLRTBewertungen(Application, ID_LRT, GUID_Ort, 2023, eBundeslaender.BadenWuerttemberg, True)
                FFHLRTBew.RealodData()

                ' When the expert rating equals the automated one, the expert rating and its
                ' reason are cleared and the object is stored again.
                If FFHLRTBew.Bewertung_Gutachterlich = FFHLRTBew.Bewertung Then
                    FFHLRTBew.Bewertung_Gutachterlich = 0
                    FFHLRTBew.Gutachterlich_Begruendung = ""
                    FFHLRTBew.Store()
                End If

            Next

            ' Reached only when all three passes have finished without an early exit.
            im1.Flag_Commit = True
            im1.Store()

            ZeigeMeldung("Fertig", "Die Verarbeitung ist abgeschlossen.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)

        Catch ex As Exception
            ' Records stored before the error stay in place, and the import record stays
            ' uncommitted.
            ZeigeMeldung("Fehler bei der Verarbeitung", ex.Message, TaskDialogIcon.Error, TaskDialogCommonButtons.Ok)
        End Try
    End Sub


#End Region

End Class
