' Observation list of the database: filter modes and the SQL of the list (used by ctlListe)

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

Public Class clsBeobachtungenList

    ''' <summary>Filter modes of the observation list. eSQL_W/F/A/V are flags (combined with Or).</summary>
    <Flags>
    Public Enum eFilterModus
        None = 0
        NurAktuelle = 1
        Filter = 2
        SQLStatement = 3
        Query = 4
        ''' <summary>
        ''' Shares its column with fm_ARTID in FilterColumns, so both modes filter tblDaten.ID_Art.
        ''' </summary>
        ArtFilter = 5
        SearchChilds_SystemCode = 6
        AlleBeobachtungenZuArt = 7
        ImportsSearchKey = 8
        ImportsWithKorrekturElementeSuche = 9
        ImportsWithKorrekturInformationsSuche = 10
        ImportsRingnummern = 11
        Beobachtungliste = 12
        tblFilterFilterbedingung = 13
        Liste_WiedervorlageErreicht = 14
        Liste_Datum_ID_Daten = 15
        Liste_Today = 16
        ''' <summary>
        ''' The only mode that sets Papierkorb, so its list shows the deleted observations instead
        ''' of the others.
        ''' </summary>
        SpeziesAuswahl = 17
        Filter_bUndAll = 18
        eFilterModusImport = 19
        filt_Rubrik_Duplikate = 20
        fm_ARTID = 21
        fm_ARTID_Gruppe = 22
        fm_ARTID_Auswahlliste = 23
        fm_ARTID_Gruppe_Spezielle = 24
        fm_Datum_Bis_Bis = 25
        fm_Korrektur = 26
        fm_Korrekturtyp = 27
        fm_eLTKat = 28
        fm_Besitzer = 29
        fm_Ersteller = 30
        fm_Beobachter = 31
        fm_TASKID = 32
        fm_SammlungID = 33
        fm_AtlasID = 34
        fm_Herkunft = 35
        fm_DB_Herkunft = 36
        fm_QuelleID = 37
        fm_QuartiertypID = 38
        fm_NachweisID = 39
        fm_VerhaltenID = 40
        fm_Mortalität_ID = 41
        fm_StadiumID = 42
        fm_SubstratID = 43
        fm_Substratzustand = 44
        fm_Wuchsstelle = 45
        fm_VerwendungsID = 46
        fm_AccuracyID = 47
        fm_ErweiterungID = 48
        fm_Geschlecht = 49
        fm_RL = 50
        fm_RLD_DE = 51
        fm_Natura2000 = 52
        fm_Schutz = 53
        fm_Druckpflichtig = 54
        fm_Mediendaten = 55
        fm_Lesezeichen = 56
        fm_Exportmarkierung = 57
        fm_Filtermarkierung = 58
        ''' <summary>
        ''' The values from here on are single bits, so a mode such as eSQL_W Or eSQL_F (384) makes
        ''' Value a raw condition. The plain modes above all lie below 64 and never match that bit
        ''' test in BuildFilter.
        ''' </summary>
        eSQL = 64
        eSQL_W = 128
        eSQL_F = 256
        eSQL_A = 512
        eSQL_V = 1024
    End Enum

    ''' <summary>Columns of tblDaten / tblArten filtered by the single-value modes of DoQuery.</summary>
    Private Shared ReadOnly FilterColumns As New Dictionary(Of eFilterModus, String) From {
        {eFilterModus.fm_ARTID, "tblDaten.ID_Art"}, {eFilterModus.ArtFilter, "tblDaten.ID_Art"},
        {eFilterModus.fm_ARTID_Gruppe, "tblArten.ID_Gruppe"}, {eFilterModus.fm_eLTKat, "tblArten.ID_Kategorie"},
        {eFilterModus.fm_RL, "tblArten.ID_RL"}, {eFilterModus.fm_RLD_DE, "tblArten.ID_RL_DE"},
        {eFilterModus.fm_Natura2000, "tblArten.ID_Natura2000"}, {eFilterModus.fm_Schutz, "tblArten.ID_Schutz"},
        {eFilterModus.fm_Besitzer, "tblDaten.GUID_Besitzer"}, {eFilterModus.fm_Ersteller, "tblDaten.GUID_Ersteller"},
        {eFilterModus.fm_Beobachter, "tblDaten.GUID_Beobachter"}, {eFilterModus.fm_TASKID, "tblDaten.ID_Task"},
        {eFilterModus.fm_SammlungID, "tblDaten.ID_Sammlung"}, {eFilterModus.fm_AtlasID, "tblDaten.ID_Atlas"},
        {eFilterModus.fm_Herkunft, "tblDaten.ID_Herkunft"}, {eFilterModus.fm_DB_Herkunft, "tblDaten.ID_DB_Herkunft"},
        {eFilterModus.fm_QuelleID, "tblDaten.ID_Quelle"}, {eFilterModus.fm_QuartiertypID, "tblDaten.ID_Quartiertyp"},
        {eFilterModus.fm_NachweisID, "tblDaten.ID_Nachweis"}, {eFilterModus.fm_VerhaltenID, "tblDaten.ID_Verhalten"},
        {eFilterModus.fm_Mortalität_ID, "tblDaten.ID_Mortalitaet"}, {eFilterModus.fm_StadiumID, "tblDaten.ID_Stadium"},
        {eFilterModus.fm_SubstratID, "tblDaten.ID_Substrat"}, {eFilterModus.fm_Substratzustand, "tblDaten.ID_Substratzustand"},
        {eFilterModus.fm_Wuchsstelle, "tblDaten.ID_Wuchsstelle"}, {eFilterModus.fm_VerwendungsID, "tblDaten.ID_Verwendung"},
        {eFilterModus.fm_AccuracyID, "tblDaten.ID_Accuracy"}, {eFilterModus.fm_ErweiterungID, "tblDaten.ID_AddIn"},
        {eFilterModus.fm_Geschlecht, "tblDaten.ID_Geschlecht"}, {eFilterModus.fm_Korrektur, "tblDaten.ID_Korrektur"},
        {eFilterModus.fm_Korrekturtyp, "tblDaten.ID_Korrekturtyp"}}

    Private ReadOnly _App As clsApplication

    Public Sub New(app As clsApplication)
        _App = app
    End Sub

    ''' <summary>WHERE expression of the last BuildFilter (without the keyword), values as @p0...</summary>
    Public Property Where As String = ""
    Public Property Args As New List(Of Object)
    ''' <summary>
    ''' Newest date first; at equal dates the higher ID comes first, which makes the order stable.
    ''' </summary>
    Public Property OrderBy As String = "ORDER BY tblDaten.Datum DESC, tblDaten.ID_Daten DESC"
    ''' <summary>
    ''' Set only by the duplicate mode; FromClause then adds an inner join that limits the list to
    ''' observations with a row in tblDatenDuplikate, one list row per matching duplicate row.
    ''' </summary>
    Public Property JoinDuplikate As Boolean
    ''' <summary>The recycle bin (ribbon "Papierkorb", mode SpeziesAuswahl): the deleted observations instead of the others.</summary>
    Public Property Papierkorb As Boolean

    Private Function P(value As Object) As String
        Args.Add(value)
        Return "@p" & (Args.Count - 1).ToString
    End Function

    ''' <summary>"'a','b'" or "a" or "{g1},{g2}" as a parameter list "@p0,@p1".</summary>
    Private Function PList(values As String) As String
        Dim l As New List(Of String)
        ' Commas and pipes both separate values, and surrounding blanks and single quotes are
        ' removed. "'a', 'b'" thus gives two parameters a and b, while the braces of "{g1}" stay
        ' part of the value.
        For Each v In values.Split(","c, "|"c)
            v = v.Trim.Trim("'"c).Trim
            ' Empty pieces are skipped, so "a,,b" yields two parameters, not three.
            If v <> "" Then l.Add(P(v))
        Next
        ' With no value left the list reads IN (NULL), which in SQL matches no row, so an empty
        ' selection shows nothing at all.
        Return If(l.Count = 0, "NULL", String.Join(",", l))
    End Function

    Private Shared Function StripWhere(s As String) As String
        s = If(s, "").Trim
        ' The keyword counts only when a blank follows or it stands alone, so WHEREABOUTS is left
        ' as it is. Substring(5) drops exactly the five letters, and Nothing becomes "".
        If s.StartsWith("WHERE ", StringComparison.OrdinalIgnoreCase) OrElse s.Equals("WHERE", StringComparison.OrdinalIgnoreCase) Then s = s.Substring(5).Trim
        Return s
    End Function

    ''' <summary>Sets Where/Args/OrderBy for a filter mode and its value; CurrentFilter is the list's FilterText.</summary>
    Public Sub BuildFilter(Modus As eFilterModus, Value As String, sOrderBy As String, CurrentFilter As String)
        ' A fresh Args list restarts the placeholders at @p0. JoinDuplikate is reset so that an
        ' earlier duplicate filter does not carry over.
        Args.Clear()
        JoinDuplikate = False
        Papierkorb = (Modus = eFilterModus.SpeziesAuswahl)
        ' A Nothing Value is treated as empty, so the Split and the concatenations below don't
        ' fail.
        Value = If(Value, "")
        Dim w As String = ""
        ' Any eSQL bit makes Value a ready SQL condition, used as it is after a leading WHERE is
        ' stripped. This test runs before the column map and the Select Case.
        If (Modus And (eFilterModus.eSQL Or eFilterModus.eSQL_W Or eFilterModus.eSQL_F Or eFilterModus.eSQL_A Or eFilterModus.eSQL_V)) <> 0 Then
            w = StripWhere(Value)
        ElseIf FilterColumns.ContainsKey(Modus) Then
            ' Example: fm_RL with Value "2|3" gives "tblArten.ID_RL IN (@p0,@p1)", with "2" and
            ' "3" as string Args.
            w = FilterColumns(Modus) & " IN (" & PList(Value) & ")"
        Else
            Select Case Modus
                ' No condition is set here. Modes without a case below also leave w empty, so only
                ' the deleted-flag condition of WhereClause applies.
                Case eFilterModus.None
                Case eFilterModus.NurAktuelle
                    ' Reuses the list's current filter text rather than Value.
                    w = StripWhere(CurrentFilter)
                Case eFilterModus.Filter, eFilterModus.Filter_bUndAll, eFilterModus.SQLStatement, eFilterModus.Query, eFilterModus.Beobachtungliste, eFilterModus.SpeziesAuswahl
                    w = StripWhere(Value)
                Case eFilterModus.tblFilterFilterbedingung
                    ' Compares the flag of the observation filter table with Value as a parameter.
                    ' That table is only joined in FromClause when its name is set.
                    w = _App.Database.FilterTable & ".Flag_Filter = " & P(Value)
                Case eFilterModus.SearchChilds_SystemCode
                    ' Prefix search: Value "A01" is bound as "A01%", which matches every species
                    ' whose SystemCode starts with A01.
                    w = "tblArten.SystemCode LIKE " & P(Value & "%")
                Case eFilterModus.AlleBeobachtungenZuArt
                    w = "tblArten.SystemCode = " & P(Value)
                Case eFilterModus.ImportsSearchKey, eFilterModus.ImportsWithKorrekturElementeSuche, eFilterModus.ImportsWithKorrekturInformationsSuche, eFilterModus.ImportsRingnummern
                    w = "tblDaten.GUID_Import IN (" & PList(Value) & ")"
                Case eFilterModus.fm_Druckpflichtig
                    w = "tblDaten.Flag_Druckpflichtig = 1"
                Case eFilterModus.fm_Lesezeichen
                    w = "tblDaten.Flag_Lesezeichen = 1"
                Case eFilterModus.fm_Exportmarkierung
                    w = "tblDaten.Flag_Export = 1"
                Case eFilterModus.fm_Filtermarkierung
                    w = _App.Database.FilterTable & ".Flag_Filter = 1"
                Case eFilterModus.fm_Mediendaten
                    w = "tblDaten.GUID_Daten IN (SELECT GUID_Parent FROM tblFilesMapping)"
                Case eFilterModus.eFilterModusImport
                    w = "tblDaten.Flag_LastImport = 1"
                Case eFilterModus.Liste_WiedervorlageErreicht
                    ' The current time is bound once, when the filter is built. A list kept open
                    ' therefore does not pick up later due dates until BuildFilter runs again.
                    w = "tblDaten.GUID_Daten IN (SELECT GUID_Daten FROM tblDatenZusatz WHERE DatumWiedervorlage <= " & P(Date.Now) & ")"
                Case eFilterModus.Liste_Today
                    ' new data of the last 24 hours, counted from now
                    w = "tblDaten.Erstellt_Am >= " & P(Date.Now.AddHours(-24))
                ' Sets no condition here; w stays empty.
                Case eFilterModus.Liste_Datum_ID_Daten
                Case eFilterModus.filt_Rubrik_Duplikate
                    ' Adds no WHERE part; the restriction comes from the inner join in FromClause.
                    JoinDuplikate = True
                Case eFilterModus.fm_ARTID_Auswahlliste, eFilterModus.fm_ARTID_Gruppe_Spezielle
                    ' Value is a single special group ID, bound as one parameter.
                    w = "tblDaten.ID_Art IN (SELECT ID_Art FROM tblSpezielleArtengruppenArten WHERE ID_SpezielleGruppe = " & P(Value) & ")"
                Case eFilterModus.fm_Datum_Bis_Bis
                    Dim d = Value.Split("|"c)
                    ' Value is "from|to" or a single date d. The upper bound is the day after
                    ' "to", compared with <, so the whole last day counts even when Datum holds a
                    ' time; a single d gives d up to the next day. CDate parses with the current
                    ' culture and throws on text it can't read.
                    w = "tblDaten.Datum >= " & P(CDate(d(0).Trim)) & " AND tblDaten.Datum < " & P(CDate(If(d.Length > 1, d(1), d(0)).Trim).AddDays(1))
            End Select
        End If
        Where = w
        ' An empty or Nothing sOrderBy restores the default, since VB compares Nothing as equal to
        ' "". A given order is appended as it is, so it must include the ORDER BY keyword.
        OrderBy = If(sOrderBy <> "", sOrderBy, "ORDER BY tblDaten.Datum DESC, tblDaten.ID_Daten DESC")
    End Sub

    ''' <summary>FROM part: observations with species, place, observer and the filter tables.</summary>
    Public Function FromClause() As String
        ' LEFT JOINs keep observations that have no species, place or observer row; those columns
        ' just come back NULL.
        Dim s = " FROM tblDaten LEFT JOIN tblArten ON tblArten.ID_Art = tblDaten.ID_Art" &
                " LEFT JOIN tblGeometrie ON tblGeometrie.GUID_Ort = tblDaten.GUID_Ort" &
                " LEFT JOIN tblBeobachter ON tblBeobachter.GUID_Beobachter = tblDaten.GUID_Beobachter"
        ' The conditions of tblFilterFilterbedingung and fm_Filtermarkierung name this table, so
        ' they depend on this join.
        If NZ(_App.Database.FilterTable) <> "" Then
            s &= " LEFT JOIN " & _App.Database.FilterTable & " ON " & _App.Database.FilterTable & ".GUID_Daten = tblDaten.GUID_Daten"
        End If
        If NZ(_App.Database.FilterTableOrte) <> "" Then
            ' The subquery renames GUID_Ort and Flag_Filter to FO_GUID_Ort and Flag_Filter_Ort, so
            ' they don't collide with columns of the same name in the observation filter table.
            s &= " LEFT JOIN (SELECT GUID_Ort AS FO_GUID_Ort, Flag_Filter AS Flag_Filter_Ort FROM " & _App.Database.FilterTableOrte & ") FO ON FO.FO_GUID_Ort = tblDaten.GUID_Ort"
        End If
        If JoinDuplikate Then s &= " INNER JOIN tblDatenDuplikate ON tblDatenDuplikate.GUID_Daten = tblDaten.GUID_Daten"
        Return s
    End Function

    Private Shared Function NZ(o As Object) As String
        ' Nothing and DBNull both become "", so a missing table name simply skips its join.
        Return If(o Is Nothing OrElse o Is DBNull.Value, "", o.ToString)
    End Function

    ''' <summary>Full WHERE (keyword included or empty): deleted rows excluded (or only they, in the recycle bin), user restriction and filter.</summary>
    Public Function WhereClause(UserWhere As String) As String
        ' COALESCE counts a NULL delete flag as 0, so rows never flagged show in the normal list
        ' and not in the recycle bin. This part is always present, so the result always has at
        ' least one condition.
        Dim parts As New List(Of String) From {"COALESCE(tblDaten.Flag_Deleted, 0) = " & If(Papierkorb, "1", "0")}
        If StripWhere(UserWhere) <> "" Then parts.Add("(" & StripWhere(UserWhere) & ")")
        If Where.Trim <> "" Then parts.Add("(" & Where & ")")
        ' Example: UserWhere "WHERE Anzahl > 5" and Where "tblDaten.ID_Art IN (@p0)" give "WHERE
        ' COALESCE(tblDaten.Flag_Deleted, 0) = 0 AND (Anzahl > 5) AND (tblDaten.ID_Art IN (@p0))".
        ' The parentheses keep an OR from spreading.
        Return "WHERE " & String.Join(" AND ", parts)
    End Function

    ''' <summary>SELECT of the list columns, limited to MaxRows (0 = all).</summary>
    Public Function SelectSQL(UserWhere As String, MaxRows As Integer) As String
        ' LIMIT is appended only for MaxRows > 0, so 0 or a negative count returns all rows.
        Return "SELECT tblDaten.ID_Daten, tblDaten.GUID_Daten, tblDaten.Datum, tblArten.Art_Deutsch AS Art, " &
               "tblArten.Art_Wissenschaftlich, tblDaten.Anzahl, tblGeometrie.Ortsbezeichnung AS Ort, tblBeobachter.Beobachter, " &
               "tblDaten.xWGS84, tblDaten.yWGS84, tblDaten.Bemerkung, tblDaten.ID_Art, tblDaten.GUID_Ort, tblDaten.GUID_Group, tblDaten.ID_AddIn" &
               FromClause() & " " & WhereClause(UserWhere) & " " & OrderBy & If(MaxRows > 0, " LIMIT " & MaxRows.ToString, "")
    End Function

    Public Function CountSQL(UserWhere As String) As String
        ' Uses the same FROM and WHERE as SelectSQL but no ORDER BY or LIMIT, so the count covers
        ' every matching row, not just those shown.
        Return "SELECT COUNT(*)" & FromClause() & " " & WhereClause(UserWhere)
    End Function

    Public Function KeysSQL(UserWhere As String) As String
        ' Uses the same ORDER BY as SelectSQL, so the keys come back in list order, without the
        ' row limit.
        Return "SELECT tblDaten.GUID_Daten, tblDaten.ID_Daten" & FromClause() & " " & WhereClause(UserWhere) & " " & OrderBy
    End Function

End Class

End Namespace
