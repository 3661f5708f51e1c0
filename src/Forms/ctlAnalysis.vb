' Analyses: counts of observations from tblDaten (per species, year, month or place), FFH rating
' courses from tblFFHBewertungen and check results, shown as a table.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.UserControls.DevEx

Namespace Global.NORNERIO.MultiBaseCS.Forms

    ''' <summary>Optional columns of the grouped species list.</summary>
    Public Class clsGroupList
        ''' <summary>
        ''' Of these flags, Auszaehlen reads only LetzterFund and Nachweisjahre, and only when it
        ''' groups by species.
        ''' </summary>
        Public Structure udtGroupListFields
            Public Artengruppe, Autor, Beobachter, Herkunft, LetzterFund, Nachweisjahre, Reproduktion, Schutzstatus, SysCode As Boolean
        End Structure
    End Class

    ''' <summary>
    ''' Shows analysis results in the inherited grid, with a bar chart below the counts, a
    ''' back/forward history of FFH results, printing and the correction list.
    ''' </summary>
    Public Class ctlAnalysis
        Inherits ctlModulListe

        ''' <summary>
        ''' Raised from the context menu with the observation GUIDs behind the selected rows.
        ''' </summary>
        Public Event SearchBeobachtungen(GUIDs_Daten As List(Of String))
        Public Event SearchOrte(GUIDs_Ort As List(Of String))
        Public Event RefreshStatusBar(sStatusText As String)
        ''' <summary>
        ''' Raised by a double click on a year cell of an FFH result, with the row's hidden IDs, its
        ''' place GUID and the year.
        ''' </summary>
        Public Event LoadFFHData(ID_Art As Integer, ID_LRT As Integer, GUID_Ort As String, Jahr As Integer)

        ''' <summary>
        ''' Drawn on the chart, printed as the first line, written as the first CSV line, and used
        ''' as the remark of correction entries from tables without a Fehler column.
        ''' </summary>
        Public Property Title As String = ""
        ''' <summary>
        ''' Cleared at the start of each count and set to the exception message when the count
        ''' fails.
        ''' </summary>
        Public Property LastErrorMsg As String = ""
        ''' <summary>
        ''' Set by the assistants from the index of the chosen source list entry.
        ''' </summary>
        Public Property DataSourceMode As eDataSourceMode
        Public Property ShowProgress As Boolean
        ''' <summary>Observations analysed; Nothing or empty = the whole database.</summary>
        Public Property GUIDs As clsGUIDCollection
        Public Property GroupListFields As clsGroupList.udtGroupListFields
        Public Property AnalysisType As eAnalysisType
        ''' <summary>
        ''' Shown by DoShowTable and written by CreatePruefbericht; ErrorsTableJoined is used
        ''' instead when the joined view is requested.
        ''' </summary>
        Public Property ErrorsTable As DataTable
        Public Property ErrorsTableJoined As DataTable
        Public Property CheckData As Object
        Public Property IsShowJoinedData As Boolean
        ''' <summary>
        ''' Its backing field _HasFFH is set by FFHAusfuehren and cleared by Auszaehlen and
        ''' DoShowTable. It gates the FFH history, saving and the double click.
        ''' </summary>
        Public ReadOnly Property HasFFH As Boolean
        ''' <summary>A count is drawn as a bar chart below its table; check and FFH results are tables only.</summary>
        Public ReadOnly Property HasChart As Boolean
            Get
                ' Only counts set series, so check results and FFH results never report a chart.
                Return _Serien.Length > 0 AndAlso HasGrid
            End Get
        End Property

        ''' <summary>
        ''' Includes series hidden through ChartSeriesVisible.
        ''' </summary>
        Public ReadOnly Property CountSeries As Integer
            Get
                Return _Serien.Length
            End Get
        End Property

        ' The chart: one bar per group and series (the value columns named in _Serien), styled by Optionen.ChartSettings.
        Private ReadOnly _Diagramm As New Panel With {.Dock = DockStyle.Bottom, .Height = 240, .Visible = False}
        ''' <summary>
        ''' Names of the value columns drawn as bars. An empty array hides the chart.
        ''' </summary>
        Private _Serien As String() = {}
        ''' <summary>
        ''' Indices into _Serien that are not drawn. They are cleared for each new table because the
        ''' indices refer to the old series.
        ''' </summary>
        Private ReadOnly _Verborgen As New HashSet(Of Integer)

        ' FFH analysis prepared by FFH*Vorbereiten and the results already shown (back/forward).
        Private _FFH_IsLRT As Boolean
        Private _FFH_ID As Integer
        Private _FFH_Titel As String = ""
        ''' <summary>
        ''' The default period is 1990–2100 until FFHParameterAendern changes it.
        ''' </summary>
        Private _FFH_VonJahr As Integer = 1990
        Private _FFH_BisJahr As Integer = 2100
        ''' <summary>
        ''' Each entry holds a title and its result table, in the order the results were computed.
        ''' </summary>
        Private ReadOnly _FFHVerlauf As New List(Of Tuple(Of String, DataTable))
        ''' <summary>
        ''' Index of the entry shown now; -1 means no FFH result exists yet.
        ''' </summary>
        Private _FFHIndex As Integer = -1

        ''' <summary>
        ''' The chart panel is docked below the grid. It is repainted on resize because the drawing
        ''' scales with its client rectangle.
        ''' </summary>
        Public Sub New()
            Controls.Add(_Diagramm)
            AddHandler _Diagramm.Paint, AddressOf Diagramm_Paint
            AddHandler _Diagramm.Resize, Sub() _Diagramm.Invalidate()
            ' Both menu entries read the GUIDs from the selected rows at click time, not when the
            ' menu is built.
            Menue("Beobachtungen anzeigen", Sub() RaiseEvent SearchBeobachtungen(Liste("_Daten")))
            Menue("Orte anzeigen", Sub() RaiseEvent SearchOrte(Liste("_Orte")))
        End Sub

        ' GUIDs behind the selected rows: the hidden list column of a count, or the GUID column of a check result.
        Private Function Liste(Spalte As String) As List(Of String)
            If Daten Is Nothing Then Return New List(Of String)
            ' Check results have no hidden list columns, so this falls back to their plain
            ' GUID_Daten or GUID_Ort column.
            If Not Daten.Columns.Contains(Spalte) Then Spalte = If(Spalte = "_Daten", "GUID_Daten", "GUID_Ort")
            If Not Daten.Columns.Contains(Spalte) Then Return New List(Of String)
            ' Count cells hold comma-joined GUIDs. Selected rows "a,b" and "b,c" yield a, b, c,
            ' with blanks dropped.
            Return Auswahl(Spalte).SelectMany(Function(s) s.Split(","c)).Where(Function(s) s <> "").Distinct().ToList()
        End Function

        Public ReadOnly Property HasGrid As Boolean
            Get
                Return Daten IsNot Nothing AndAlso Daten.Columns.Count > 0
            End Get
        End Property

        Public Property ChartSeriesVisible(Index As Integer) As Boolean
            Get
                Return Not _Verborgen.Contains(Index)
            End Get
            Set(value As Boolean)
                ' Hiding an index already hidden, or showing one already shown, changes nothing
                ' but the repaint.
                If value Then _Verborgen.Remove(Index) Else _Verborgen.Add(Index)
                _Diagramm.Invalidate()
            End Set
        End Property

        Public Sub ClearGUIDs()
            GUIDs = Nothing
        End Sub

        ''' <summary>The analyses read tblDaten themselves, so an empty GUID list means the whole database.</summary>
        Public Function CanWorkDataBaseWithoutGUIDs(Typ As eAnalysisType) As Boolean
            ' True for every type, because the counts filter tblDaten in memory and treat no GUIDs
            ' as all rows.
            Return True
        End Function

        ''' <summary>Asks for the data source (list, selection, whole database). False = cancelled.</summary>
        Public Function ShowAssistent(Typ As eAnalysisType) As Boolean
            ' Entry 0 maps to Liste_Alle_Eintraege, 1 to ausgewaehlteBeobachtungen and 2 ("Ganze
            ' Datenbank") to Layer.
            Dim Wahl = Auswahldialog("Auswertung: " & Typ.ToString(), {"Alle Einträge der Liste", "Markierte Einträge der Liste", "Ganze Datenbank"}, Nothing)
            If Wahl.Item1 < 0 Then Return False
            DataSourceMode = {eDataSourceMode.Liste_Alle_Eintraege, eDataSourceMode.ausgewaehlteBeobachtungen, eDataSourceMode.Layer}(Wahl.Item1)
            Return True
        End Function

        ''' <summary>Asks for the bat analysis and the data source; Undefiniert = cancelled.</summary>
        Public Function ShowAssistent_BatBase() As eAnalysisTypeBatBase
            ' Undefiniert is excluded so that the dialog's second index addresses Typen directly
            ' and Undefiniert stays free to signal cancel.
            Dim Typen = [Enum].GetValues(GetType(eAnalysisTypeBatBase)).Cast(Of eAnalysisTypeBatBase).Where(Function(t) t <> eAnalysisTypeBatBase.Undefiniert).ToList()
            Dim Wahl = Auswahldialog("BatBase-Auswertung", {"Alle Einträge der Liste", "Markierte Einträge der Liste", "Ganze Datenbank"}, Typen.Select(Function(t) t.ToString()).ToArray())
            If Wahl.Item1 < 0 OrElse Wahl.Item2 < 0 Then Return eAnalysisTypeBatBase.Undefiniert
            DataSourceMode = {eDataSourceMode.Liste_Alle_Eintraege, eDataSourceMode.ausgewaehlteBeobachtungen, eDataSourceMode.Layer}(Wahl.Item1)
            Return Typen(Wahl.Item2)
        End Function

        ''' <summary>
        ''' The enum name alone decides the grouping in Auszaehlen.
        ''' </summary>
        Public Function DoAnalysis(Typ As eAnalysisType, nCountGUIDs As Integer) As Boolean
            AnalysisType = Typ
            Return Auszaehlen(Typ.ToString(), False)
        End Function

        ''' <summary>
        ''' Same count, limited to rows of the BatBase add-in.
        ''' </summary>
        Public Function DoAnalysis_BatBase(Typ As eAnalysisTypeBatBase) As Boolean
            Return Auszaehlen(Typ.ToString(), True)
        End Function

        ''' <summary>Groups the observations by what the analysis name says (month/decade/pentad of the year, MTB, MTBQ, grid, year, place; else species) and counts them.</summary>
        Private Function Auszaehlen(Name As String, IsBatBase As Boolean) As Boolean
            LastErrorMsg = ""
            ' Clears the FFH state through the backing field, so the FFH history and double click
            ' no longer act on the count.
            _HasFFH = False
            Try
                ' Loads every non-deleted observation with its place and species name, German
                ' first and scientific as the fallback. Only the BatBase variant passes @p0; the
                ' GUID filter is applied afterwards in memory.
                Dim Quelle = clsModulDaten.Tabelle(_App, 0, "SELECT d.GUID_Daten, COALESCE(a.Art_Deutsch, a.Art_Wissenschaftlich) AS Art, d.Datum, d.Anzahl, d.GUID_Ort, d.MTB, d.MTBQ, d.Raster, g.Ortsbezeichnung FROM tblDaten d " &
                                                   "LEFT JOIN tblGeometrie g ON g.GUID_Ort = d.GUID_Ort LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art WHERE d.Flag_Deleted = 0" & If(IsBatBase, " AND d.ID_AddIn = @p0", ""),
                                                   If(IsBatBase, New Object() {CInt(eAddInType.BatBase)}, New Object() {}))
                ' Nothing means no filter. The set compares GUIDs case-insensitively, so "{ab..}"
                ' matches "{AB..}".
                Dim Menge As HashSet(Of String) = If(GUIDs Is Nothing OrElse GUIDs.GUIDs Is Nothing OrElse GUIDs.GUIDs.Count = 0, Nothing,
                                                     New HashSet(Of String)(GUIDs.GUIDs, StringComparer.OrdinalIgnoreCase))
                Dim Zeilen = Quelle.Rows.Cast(Of DataRow).Where(Function(r) Menge Is Nothing OrElse Menge.Contains(CStr(r("GUID_Daten")))).ToList()
                ' The branch order matters because names are matched by substring on the
                ' lower-cased name.
                Dim N As String = Name.ToLowerInvariant()
                Dim Schluessel As Func(Of DataRow, String)
                Dim Kopf As String
                ' The key is the two-digit month, so 7 May gives "05".
                If N.Contains("monat") Then
                    Kopf = "Monat" : Schluessel = Function(r) If(r.IsNull("Datum"), "", CDate(r("Datum")).ToString("MM"))
                ElseIf N.Contains("dekade") Then
                    ' Days 1–10 give 1, days 11–20 give 2, and days 21–31 give 3; Math.Min folds
                    ' day 31 ((31-1)\10+1 = 4) into 3. 25 March gives "03/3".
                    Kopf = "Dekade" : Schluessel = Function(r) If(r.IsNull("Datum"), "", CDate(r("Datum")).ToString("MM") & "/" & Math.Min(3, (CDate(r("Datum")).Day - 1) \ 10 + 1))
                ElseIf N.Contains("pentade") Then
                    ' Five-day blocks of the year: day 33 gives (32\5)+1 = "07". Day 366 of a leap
                    ' year gives 74.
                    Kopf = "Pentade" : Schluessel = Function(r) If(r.IsNull("Datum"), "", ((CDate(r("Datum")).DayOfYear - 1) \ 5 + 1).ToString("00"))
                ElseIf N.Contains("mtbq") Then
                    Kopf = "MTBQ" : Schluessel = Function(r) Convert.ToString(r("MTBQ"))
                ElseIf N.Contains("mtb") Then
                    Kopf = "MTB" : Schluessel = Function(r) Convert.ToString(r("MTB"))
                ElseIf N.Contains("raster") AndAlso Not N.Contains("jahr") Then
                    Kopf = "Raster" : Schluessel = Function(r) Convert.ToString(r("Raster"))
                ElseIf N.Contains("jahr") Then
                    Kopf = "Jahr" : Schluessel = Function(r) If(r.IsNull("Datum"), "", CDate(r("Datum")).Year.ToString())
                ElseIf N.Contains("ort") OrElse N.Contains("flaeche") OrElse N.Contains("region") OrElse N.Contains("gebiet") Then
                    Kopf = "Ort" : Schluessel = Function(r) Convert.ToString(r("Ortsbezeichnung"))
                Else
                    Kopf = "Art" : Schluessel = Function(r) Convert.ToString(r("Art"))
                End If
                Dim Dt As New DataTable
                Dt.Columns.Add(Kopf)
                Dt.Columns.Add("Beobachtungen", GetType(Integer))
                Dt.Columns.Add("Individuen", GetType(Long))
                Dt.Columns.Add("ErsterFund", GetType(Date))
                ' The species list carries these columns only when GroupListFields asks for them;
                ' all other groupings always carry them.
                If Kopf <> "Art" OrElse GroupListFields.LetzterFund Then Dt.Columns.Add("LetzterFund", GetType(Date))
                If Kopf <> "Art" OrElse GroupListFields.Nachweisjahre Then Dt.Columns.Add("Nachweisjahre")
                ' Hidden list columns read by Liste for the context menu.
                Dt.Columns.Add("_Daten")
                Dt.Columns.Add("_Orte")
                ' Groups are ordered by the key text, so years and zero-padded months sort in
                ' numeric order.
                For Each Gruppe In Zeilen.GroupBy(Schluessel).OrderBy(Function(g) g.Key)
                    Dim Funde = Gruppe.Where(Function(r) Not r.IsNull("Datum")).Select(Function(r) CDate(r("Datum"))).ToList()
                    Dim Z = Dt.NewRow()
                    Z(Kopf) = Gruppe.Key
                    Z("Beobachtungen") = Gruppe.Count()
                    ' A null Anzahl counts as 0, so counts 3, null and 2 give 5 individuals.
                    Z("Individuen") = Gruppe.Sum(Function(x) If(x.IsNull("Anzahl"), 0L, Convert.ToInt64(x("Anzahl"))))
                    ' Without any dated row, the dates stay DBNull.
                    If Funde.Count > 0 Then Z("ErsterFund") = Funde.Min()
                    If Funde.Count > 0 AndAlso Dt.Columns.Contains("LetzterFund") Then Z("LetzterFund") = Funde.Max()
                    ' Distinct years in ascending order, e.g. "2019, 2021".
                    If Dt.Columns.Contains("Nachweisjahre") Then Z("Nachweisjahre") = String.Join(", ", Funde.Select(Function(d) d.Year).Distinct().OrderBy(Function(j) j))
                    Z("_Daten") = String.Join(",", Gruppe.Select(Function(x) CStr(x("GUID_Daten"))))
                    ' The place GUIDs are made distinct here, unlike _Daten, which keeps one entry
                    ' per observation.
                    Z("_Orte") = String.Join(",", Gruppe.Select(Function(x) Convert.ToString(x("GUID_Ort"))).Distinct())
                    Dt.Rows.Add(Z)
                Next
                ' Thousands separators come from the current culture, e.g. "Monat (1.234
                ' Beobachtungen)".
                Title = Name & " (" & Zeilen.Count.ToString("#,##0") & " Beobachtungen)"
                ' Observations and individuals become the two chart series.
                ZeigeTabelle(Dt, {"Beobachtungen", "Individuen"})
                Return True
            Catch ex As Exception
                LastErrorMsg = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Zeige must run first so the grid columns exist when the underscore columns are hidden
        ''' below.
        ''' </summary>
        Private Sub ZeigeTabelle(Dt As DataTable, Optional Serien As String() = Nothing)
            Zeige(Dt)
            _Serien = If(Serien, {})
            _Verborgen.Clear()
            ' Tables shown without series hide the chart.
            _Diagramm.Visible = _Serien.Length > 0
            _Diagramm.Invalidate()
            For Each Spalte As DataGridViewColumn In Grid.Columns
                If Spalte.Name.StartsWith("_") Then Spalte.Visible = False
            Next
            RefreshStatusBarEx()
        End Sub

        ''' <summary>Shows the result of a data check (ErrorsTable, or ErrorsTableJoined when IsShowJoinedData).</summary>
        Public Sub DoShowTable(Typ As eAnalysisType, sTitle As String)
            AnalysisType = Typ
            Title = sTitle
            _HasFFH = False
            ' Falls back to an empty table when the chosen check table is Nothing, so HasGrid
            ' turns False.
            ZeigeTabelle(If(If(IsShowJoinedData, ErrorsTableJoined, ErrorsTable), New DataTable))
        End Sub

        ' The hidden list columns ("_Daten", "_Orte") stay hidden also when the grid makes its columns only once it is shown.
        Private Sub Grid_ColumnAdded(sender As Object, e As DataGridViewColumnEventArgs) Handles Grid.ColumnAdded
            ' Checks DataPropertyName too, since a column's name can differ from its bound field.
            If e.Column.Name.StartsWith("_") OrElse e.Column.DataPropertyName.StartsWith("_") Then e.Column.Visible = False
        End Sub

        Public Sub RefreshStyle()
            Grid.Refresh()
            _Diagramm.Invalidate()
        End Sub

        Private Sub Diagramm_Paint(sender As Object, e As PaintEventArgs)
            ' Without data, nothing is painted, not even the background.
            If Daten Is Nothing OrElse _App Is Nothing Then Return
            Dim S = _App.Optionen.ChartSettings
            Dim G = e.Graphics, Flaeche = _Diagramm.ClientRectangle
            ' Vertical gradient from white at the top to the back colour; a panel of zero height
            ' skips the gradient brush.
            If S.IsGradientBackColor AndAlso Flaeche.Height > 0 Then
                Using B As New Drawing2D.LinearGradientBrush(Flaeche, Color.White, S.ChartBackColor, 90.0F)
                    G.FillRectangle(B, Flaeche)
                End Using
            Else
                G.Clear(S.ChartBackColor)
            End If
            G.DrawString(Title, Font, Brushes.Black, Flaeche.Left + 4, Flaeche.Top + 4)
            Dim Serien = Enumerable.Range(0, _Serien.Length).Where(Function(i) ChartSeriesVisible(i)).ToList()
            ' The DefaultView order is used, so bars follow the grid's current sort and filter.
            Dim Zeilen = Daten.DefaultView.Cast(Of DataRowView).ToList()
            If Serien.Count = 0 OrElse Zeilen.Count = 0 Then Return
            Dim Wert = Function(r As DataRowView, i As Integer) If(r.Row.IsNull(_Serien(i)), 0.0, Convert.ToDouble(r(_Serien(i))))
            ' At least 1, so an all-zero table still divides safely. A largest value of 480 scales
            ' the bars to 480.
            Dim Max = Math.Max(1.0, Zeilen.SelectMany(Function(r) Serien.Select(Function(i) Wert(r, i))).Max())
            ' Room for one legend line per series: 2 series with a 13 px font give 8 + 2·15 = 38
            ' px.
            Dim Oben = 8 + Serien.Count * (Font.Height + 2)
            ' Leaves 50 px on the left for the scale, 20 px on the right and 24 px below for group
            ' labels; the Max calls keep it at least 1 px.
            Dim Rand As New Rectangle(Flaeche.Left + 50, Flaeche.Top + Oben, Math.Max(1, Flaeche.Width - 70), Math.Max(1, Flaeche.Height - Oben - 24))
            If S.IsPrimaryGridLinesHorizontal Then
                Using Stift As New Pen(S.GridLineColor)
                    For k = 0 To 4
                        ' Five lines at 0, 25, 50, 75 and 100 %. With Max 480 they are labelled 0,
                        ' 120, 240, 360 and 480.
                        Dim Y = Rand.Bottom - CInt(Rand.Height * k / 4)
                        G.DrawLine(Stift, Rand.Left, Y, Rand.Right, Y)
                        G.DrawString((Max * k / 4).ToString("#,##0.##"), Font, Brushes.Black, Flaeche.Left + 2, Y - Font.Height \ 2)
                    Next
                End Using
            End If
            ' Each row gets a slot; its bars fill the middle 80 % and share it equally. A width of
            ' 600 with 10 rows and 2 series gives slot 60, bar 24, and bars at +6 and +30.
            Dim Breite = CSng(Rand.Width / Zeilen.Count), Balken = CSng(Rand.Width / Zeilen.Count * 0.8 / Serien.Count)
            For z = 0 To Zeilen.Count - 1
                For k = 0 To Serien.Count - 1
                    Dim H = CSng(Rand.Height * Wert(Zeilen(z), Serien(k)) / Max)
                    Dim R As New RectangleF(Rand.Left + z * Breite + Breite * 0.1F + k * Balken, Rand.Bottom - H, Balken, H)
                    ' Colours and borders are looked up by the series index, not the column name.
                    Using B As New SolidBrush(S.BarColor(Serien(k)))
                        G.FillRectangle(B, R)
                    End Using
                    If S.BorderWidth(Serien(k)) > 0 Then
                        Using Stift As New Pen(S.BorderColor(Serien(k)), S.BorderWidth(Serien(k)))
                            G.DrawRectangle(Stift, R.X, R.Y, R.Width, R.Height)
                        End Using
                    End If
                Next
                ' The group label (column 0) is drawn only when a slot is at least 30 px wide, so
                ' narrow slots stay unlabelled.
                If Breite >= 30 Then G.DrawString(Convert.ToString(Zeilen(z)(0)), Font, Brushes.Black, Rand.Left + z * Breite, Rand.Bottom + 2)
            Next
            ' Any position other than keine draws the legend at the top right.
            If S.LegendenPosition = eLegendenPosition.keine Then Return
            Dim X = Flaeche.Right - 150
            For k = 0 To Serien.Count - 1
                Using B As New SolidBrush(S.BarColor(Serien(k)))
                    G.FillRectangle(B, X, Flaeche.Top + 4 + k * (Font.Height + 2), 10, 10)
                End Using
                ' Uses the grid header, so labels renamed with EditLegendText appear here.
                G.DrawString(If(Grid.Columns.Contains(_Serien(Serien(k))), Grid.Columns(_Serien(Serien(k))).HeaderText, _Serien(Serien(k))), Font, Brushes.Black, X + 14, Flaeche.Top + 2 + k * (Font.Height + 2))
            Next
        End Sub

        Public Sub RefreshStatusBarEx()
            RaiseEvent RefreshStatusBar(If(HasGrid, NumRows.ToString("#,##0") & " Zeilen", ""))
        End Sub

        ''' <summary>Asks for the period of the FFH analyses ("from-to" years). False = cancelled.</summary>
        Public Function FFHParameterAendern() As Boolean
            ' Cancel returns "", which splits into one part and is rejected. "2000-2020" is
            ' accepted.
            Dim Eingabe As String = InputBox("Zeitraum der FFH-Auswertung (Jahr von-bis):", "FFH-Auswertung", _FFH_VonJahr & "-" & _FFH_BisJahr)
            Dim Teile = Eingabe.Split("-"c)
            Dim Von, Bis As Integer
            ' Equal years are allowed. Negative numbers split into more than two parts and fail.
            If Teile.Length <> 2 OrElse Not Integer.TryParse(Teile(0), Von) OrElse Not Integer.TryParse(Teile(1), Bis) OrElse Von > Bis Then Return False
            _FFH_VonJahr = Von
            _FFH_BisJahr = Bis
            Return True
        End Function

        Public Function FFHArtenVorbereiten(Tool As eFFHAnalysisTool, ID_Art As Integer, Titel As String) As Boolean
            ' Writes the backing field of the read-only FFH_Tool.
            _FFH_Tool = CInt(Tool)
            ' The title becomes the tool name, followed by ": Titel" only when Titel is not empty.
            Return FFHVorbereiten(False, ID_Art, FFH_Analysis_Selector.ToolName(Tool) & If(Titel = "", "", ": " & Titel))
        End Function

        Public Function FFHLRTVorbereiten(Tool As eFFHLRTAnalysisTool, ID_LRT As Integer, Titel As String) As Boolean
            _FFH_Tool = CInt(Tool)
            Return FFHVorbereiten(True, ID_LRT, FFHLRT_Analysis_Selector.ToolName(Tool) & If(Titel = "", "", ": " & Titel))
        End Function

        ''' <summary>
        ''' Only records the choice. The query runs in FFHAusfuehren.
        ''' </summary>
        Private Function FFHVorbereiten(IsLRT As Boolean, ID As Integer, Titel As String) As Boolean
            _FFH_IsLRT = IsLRT
            _FFH_ID = ID
            _FFH_Titel = Titel
            Title = Titel
            Return True
        End Function

        ''' <summary>Rating course: one row per site and species/habitat type, one column per year (A/B/C).</summary>
        Public Sub FFHAusfuehren()
            ' The filter column follows the kind of analysis. An ID of 0 means every species or
            ' habitat type, and the year range is inclusive.
            Dim Quelle = clsModulDaten.Tabelle(_App, 0, "SELECT b.ID_Art, b.ID_LRT, COALESCE(a.Art_Deutsch, a.Art_Wissenschaftlich, l.Bezeichnung) AS Name, b.GUID_Ort, g.Ortsbezeichnung, b.Jahr, b.Bewertung FROM tblFFHBewertungen b " &
                                               "LEFT JOIN tblArten a ON a.ID_Art = b.ID_Art LEFT JOIN tblFFHLRT l ON l.ID_LRT = b.ID_LRT LEFT JOIN tblGeometrie g ON g.GUID_Ort = b.GUID_Ort WHERE " & If(_FFH_IsLRT, "b.ID_LRT", "b.ID_Art") & " > 0 AND (@p0 = 0 OR " &
                                               If(_FFH_IsLRT, "b.ID_LRT", "b.ID_Art") & " = @p0) AND b.Jahr BETWEEN @p1 AND @p2", _FFH_ID, _FFH_VonJahr, _FFH_BisJahr)
            Dim Zeilen = Quelle.Rows.Cast(Of DataRow).ToList()
            ' One column per year that has a rating, in ascending order.
            Dim Jahre = Zeilen.Select(Function(r) Convert.ToInt32(r("Jahr"))).Distinct().OrderBy(Function(j) j).ToList()
            Dim Dt As New DataTable
            ' Hidden IDs that the double click passes on with LoadFFHData.
            Dt.Columns.Add("_ID_Art", GetType(Integer))
            Dt.Columns.Add("_ID_LRT", GetType(Integer))
            Dim Name = Dt.Columns.Add(If(_FFH_IsLRT, "Lebensraumtyp", "Art"))
            Dt.Columns.Add("Ort")
            For Each J In Jahre
                Dt.Columns.Add(J.ToString())
            Next
            Dt.Columns.Add("_Orte")
            ' One row per species, habitat type and place. All three parts of the key must match.
            For Each Gruppe In Zeilen.GroupBy(Function(r) Tuple.Create(Convert.ToInt32(r("ID_Art")), Convert.ToInt32(r("ID_LRT")), Convert.ToString(r("GUID_Ort"))))
                Dim R = Dt.NewRow()
                R("_ID_Art") = Gruppe.Key.Item1
                R("_ID_LRT") = Gruppe.Key.Item2
                ' Name and place are taken from the group's first row.
                R(Name) = Convert.ToString(Gruppe.First()("Name"))
                R("Ort") = Convert.ToString(Gruppe.First()("Ortsbezeichnung"))
                R("_Orte") = Gruppe.Key.Item3
                For Each Z In Gruppe
                    Dim Note As Integer = If(Z.IsNull("Bewertung"), 0, Convert.ToInt32(Z("Bewertung")))
                    ' Ratings 1, 2 and 3 show as A, B and C; any other value leaves the cell
                    ' blank. A second rating in the same year overwrites the first.
                    R(Convert.ToString(Z("Jahr"))) = If(Note >= 1 AndAlso Note <= 3, "ABC"(Note - 1).ToString(), "")
                Next
                Dt.Rows.Add(R)
            Next
            Title = _FFH_Titel
            _HasFFH = True
            ' Like browser history, entries after the current one are dropped. With 4 entries at
            ' index 1, entries 2 and 3 go, and the new result lands at index 2.
            If _FFHIndex < _FFHVerlauf.Count - 1 Then _FFHVerlauf.RemoveRange(_FFHIndex + 1, _FFHVerlauf.Count - _FFHIndex - 1)
            _FFHVerlauf.Add(Tuple.Create(Title, Dt))
            _FFHIndex = _FFHVerlauf.Count - 1
            ZeigeTabelle(Dt)
        End Sub

        Public ReadOnly Property CanFFHVerlaufZurueck As Boolean
            Get
                Return _HasFFH AndAlso _FFHIndex > 0
            End Get
        End Property

        Public ReadOnly Property CanFFHVerlaufVor As Boolean
            Get
                Return _HasFFH AndAlso _FFHIndex < _FFHVerlauf.Count - 1
            End Get
        End Property

        Public ReadOnly Property CanFFHSpeichern As Boolean
            Get
                Return _HasFFH AndAlso NumRows > 0
            End Get
        End Property

        Public Sub FFHVerlaufZurueck()
            FFHVerlauf(-1)
        End Sub

        Public Sub FFHVerlaufVor()
            FFHVerlauf(1)
        End Sub

        ' Shows an FFH result shown before again.
        Private Sub FFHVerlauf(Schritt As Integer)
            Dim I As Integer = _FFHIndex + Schritt
            ' Steps beyond either end are ignored.
            If I < 0 OrElse I >= _FFHVerlauf.Count Then Return
            _FFHIndex = I
            Title = _FFHVerlauf(I).Item1
            ZeigeTabelle(_FFHVerlauf(I).Item2)
        End Sub

        ''' <summary>Species (True) or habitat-type (False) analysis prepared last, and its tool (for "change parameters").</summary>
        Public ReadOnly Property FFH_IsArten As Boolean
            Get
                Return Not _FFH_IsLRT
            End Get
        End Property

        ''' <summary>
        ''' Set by FFHArtenVorbereiten and FFHLRTVorbereiten from the tool enum.
        ''' </summary>
        Public ReadOnly Property FFH_Tool As Integer

        Public Sub SaveAnalysis()
            SaveTable("")
        End Sub

        ''' <summary>The series of a result are its columns, so the data are saved as the table.</summary>
        Public Sub SaveChartData()
            ' The bars are the table's value columns, so the table is saved.
            SaveTable("")
        End Sub

        Public Sub PrintSetup()
            ' All three print dialogs share _Druck, so page settings carry over to the preview and
            ' the print.
            Using D As New PageSetupDialog With {.Document = _Druck}
                D.ShowDialog(Me)
            End Using
        End Sub

        Public Sub PrintPreview()
            Using D As New PrintPreviewDialog With {.Document = _Druck}
                D.ShowDialog(Me)
            End Using
        End Sub

        Public Sub Print()
            Using D As New PrintDialog With {.Document = _Druck}
                If D.ShowDialog(Me) = DialogResult.OK Then _Druck.Print()
            End Using
        End Sub

        ' Prints the title and the visible columns of the table, one line per row, page by page.
        Private WithEvents _Druck As New System.Drawing.Printing.PrintDocument
        ''' <summary>
        ''' -1 means the title and header are still to print; otherwise it is the next grid row. It
        ''' survives between PrintPage calls.
        ''' </summary>
        Private _DruckZeile As Integer

        Private Sub _Druck_BeginPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles _Druck.BeginPrint
            ' Reset for each run, so a preview followed by a print starts at the top again.
            _DruckZeile = -1
        End Sub

        Private Sub _Druck_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles _Druck.PrintPage
            ' Only visible columns in display order are printed, so the hidden underscore columns
            ' are left out.
            Dim Spalten = Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            Dim Y As Single = e.MarginBounds.Top
            Dim Hoehe As Single = Font.GetHeight(e.Graphics) + 2
            If _DruckZeile < 0 Then
                e.Graphics.DrawString(Title, New Font(Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left, Y)
                Y += Hoehe * 2
                e.Graphics.DrawString(String.Join(vbTab, Spalten.Select(Function(c) c.HeaderText)), Font, Brushes.Black, e.MarginBounds.Left, Y)
                Y += Hoehe
                _DruckZeile = 0
            End If
            ' Rows are printed until the page margin is reached. A 900 px margin area with 16 px
            ' lines takes about 56 rows.
            While _DruckZeile < Grid.Rows.Count AndAlso Y + Hoehe <= e.MarginBounds.Bottom
                Dim Zeile = Grid.Rows(_DruckZeile)
                ' Uses FormattedValue, so dates and numbers print as the grid shows them.
                e.Graphics.DrawString(String.Join(vbTab, Spalten.Select(Function(c) Convert.ToString(Zeile.Cells(c.Index).FormattedValue))), Font, Brushes.Black, e.MarginBounds.Left, Y)
                Y += Hoehe
                _DruckZeile += 1
            End While
            e.HasMorePages = _DruckZeile < Grid.Rows.Count
        End Sub

        ''' <summary>Enters the observations of the selected check-result rows (all rows if none is selected) in the correction list.</summary>
        Public Sub AddToKorrekturliste()
            If Daten Is Nothing OrElse Not Daten.Columns.Contains("GUID_Daten") Then Return
            ' Rows come in grid order; with no selection, every row is taken.
            Dim Zeilen = If(NumSelected > 0, Grid.SelectedRows.Cast(Of DataGridViewRow), Grid.Rows.Cast(Of DataGridViewRow)).
                Select(Function(z) CType(z.DataBoundItem, DataRowView).Row).ToList()
            For Each R In Zeilen
                ' One entry per row, with status 0 and entity 1. The remark is the row's Fehler
                ' text when that column exists, else the title.
                clsModulDaten.Ausfuehren(_App, "INSERT INTO tblKorrekturElemente (GUID_KorrekturElement, GUID_Parent, ID_Entity, ID_Status, Bemerkung, Datum) VALUES (@p0, @p1, 1, 0, @p2, @p3)",
                                         clsModulDaten.NeueGUID(), R("GUID_Daten"), If(Daten.Columns.Contains("Fehler"), R("Fehler"), Title), Date.Now)
            Next
            Hinweis("Korrekturliste", Zeilen.Count & " Einträge wurden in die Korrekturliste eingetragen.")
        End Sub

        ''' <summary>Deletes all entries of the correction list after asking.</summary>
        Public Sub ClearKorrekturliste()
            If _App.ShowTaskDialog(Me, "Korrekturliste leeren", "Sollen alle Einträge der Korrekturliste gelöscht werden?", Microsoft.Samples.TaskDialogIcon.Information, "", Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No) <> NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons.Yes Then Return
            ' The value returned by Ausfuehren is shown in front of the message text.
            Hinweis("Korrekturliste", clsModulDaten.Ausfuehren(_App, "DELETE FROM tblKorrekturElemente") & " Einträge wurden gelöscht.")
        End Sub

        ''' <summary>Writes the check result (with the observations' fields when IsJoined) to a CSV report.</summary>
        Public Sub CreatePruefbericht(IsJoined As Boolean)
            Dim Bericht As DataTable = If(IsJoined, ErrorsTableJoined, ErrorsTable)
            If Bericht Is Nothing Then
                Hinweis("Prüfbericht", "Es liegt kein Prüfergebnis vor.")
                Return
            End If
            ' An empty name means the user cancelled.
            Dim Datei = Dateiwahl(True, "CSV-Dateien|*.csv", "Pruefbericht.csv")
            If Datei = "" Then Return
            Dim Spalten = Bericht.Columns.Cast(Of DataColumn).ToList()
            ' The first line is the title and the second is the semicolon-separated header.
            Dim Zeilen As New List(Of String) From {Title, String.Join(";", Spalten.Select(Function(c) c.ColumnName))}
            ' Semicolons inside values become commas, so "a;b" cannot shift the columns. Values
            ' are not quoted.
            Zeilen.AddRange(Bericht.Rows.Cast(Of DataRow).Select(Function(r) String.Join(";", Spalten.Select(Function(c) Convert.ToString(r(c)).Replace(";", ",")))))
            System.IO.File.WriteAllLines(Datei, Zeilen, System.Text.Encoding.UTF8)
        End Sub

        Public Sub EditChartTitle()
            Dim Text As String = InputBox("Titel der Auswertung:", "Titel", Title)
            ' Both statements after Then are conditional, so an empty input keeps the title and
            ' skips the status refresh.
            If Text <> "" Then Title = Text : RefreshStatusBarEx()
        End Sub

        ''' <summary>Renames the header of a value column (series i, from 0).</summary>
        Public Sub EditLegendText(Serie As Integer)
            ' The first visible column is the grouping column, so series 0 renames the second
            ' visible column, e.g. "Beobachtungen".
            Umbenennen(Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Skip(1 + Serie).FirstOrDefault())
        End Sub

        ''' <summary>Renames the header of the selected column.</summary>
        Public Sub EditLabels()
            Umbenennen(Grid.CurrentCell?.OwningColumn)
        End Sub

        ''' <summary>Renames the header of the grouping column (True) or of the first value column (False).</summary>
        Public Sub EditAxisTitle(IsXAchse As Boolean)
            Umbenennen(Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Skip(If(IsXAchse, 0, 1)).FirstOrDefault())
        End Sub

        Private Sub Umbenennen(Spalte As DataGridViewColumn)
            If Spalte Is Nothing Then Return
            Dim Text As String = InputBox("Beschriftung:", "Beschriftung", Spalte.HeaderText)
            ' Cancel or an empty input leaves the header unchanged.
            If Text <> "" Then Spalte.HeaderText = Text
        End Sub

        ''' <summary>Makes the table's font larger or smaller by Schritt points.</summary>
        Public Sub ChangeLabelFontSize(Schritt As Integer)
            ' Clamped to 6–24 points: 23 + 2 gives 24.
            Grid.Font = New Font(Grid.Font.FontFamily, Math.Max(6, Math.Min(24, Grid.Font.Size + Schritt)))
        End Sub

        ' A double click on a year cell of an FFH result opens that rating in the FFH monitoring.
        Private Sub Grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellDoubleClick
            Dim Jahr As Integer
            ' Only year columns have names that parse as integers, e.g. "2015".
            If Not _HasFFH OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse Not Integer.TryParse(Grid.Columns(e.ColumnIndex).Name, Jahr) Then Return
            Dim R = CType(Grid.Rows(e.RowIndex).DataBoundItem, DataRowView).Row
            RaiseEvent LoadFFHData(CInt(R("_ID_Art")), CInt(R("_ID_LRT")), CStr(R("_Orte")), Jahr)
        End Sub

        ''' <summary>Small choice dialog: data source and, if given, a second list. Returns the chosen indices (-1 = cancelled).</summary>
        Private Function Auswahldialog(Titel As String, Quellen() As String, Typen() As String) As Tuple(Of Integer, Integer)
            ' The dialog is made taller when it has the second list.
            Using F As New Form With {.Text = Titel, .Width = 420, .Height = If(Typen Is Nothing, 200, 420), .StartPosition = FormStartPosition.CenterParent,
                                      .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
                Dim ListeQuelle As New ListBox With {.Dock = DockStyle.Top, .Height = 70}
                ListeQuelle.Items.AddRange(Quellen)
                ListeQuelle.SelectedIndex = 0
                Dim ListeTyp As New ListBox With {.Dock = DockStyle.Fill}
                If Typen IsNot Nothing Then
                    ListeTyp.Items.AddRange(Typen)
                    If Typen.Length > 0 Then ListeTyp.SelectedIndex = 0
                    ' Added before the top list and the button so that its Fill docking takes the
                    ' space left between them.
                    F.Controls.Add(ListeTyp)
                End If
                Dim Ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                F.Controls.Add(ListeQuelle)
                F.Controls.Add(Ok)
                F.AcceptButton = Ok
                ' Closing without OK returns (-1, -1), which both assistants treat as cancel.
                If F.ShowDialog(Me) <> DialogResult.OK Then Return Tuple.Create(-1, -1)
                ' Without a second list, the second index is 0.
                Return Tuple.Create(ListeQuelle.SelectedIndex, If(Typen Is Nothing, 0, ListeTyp.SelectedIndex))
            End Using
        End Function
    End Class

End Namespace
