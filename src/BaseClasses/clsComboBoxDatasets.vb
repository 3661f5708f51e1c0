Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' The data of the selection lists (combos, list searches): one query per list type on the
    ''' reference tables of the open database, cached until Refresh. Every table has the value
    ''' column (ValueMember), the text column (DisplayMember) and STDTableRow (1 = standard row,
    ''' 0 = the optional "all"/empty row).
    ''' </summary>
    Public Class clsComboBoxDatasets

        ''' <summary>
        ''' Alle (0) only serves Refresh to drop every cached list; Definieren has no query for it
        ''' and throws.
        ''' </summary>
        Public Enum eComboDatasetTyp
            Alle = 0
            ''' <summary>
            ''' Artengruppe_Standard, ListSearch_Artengruppen and cdt_TierartengruppenArt share one
            ''' query in Definieren but are cached separately.
            ''' </summary>
            Artengruppe_Standard
            ListSearch_Artengruppen
            Ortstyp
            cdt_Accuracy
            cdt_Atlas
            cdt_Beobachter
            cdt_DBHerkunft
            cdt_ELTKategorie
            cdt_Erweiterung
            cdt_Gefaehrdungsgrad
            cdt_Geschlecht
            cdt_Herkunft
            cdt_KorrekturTyp
            cdt_Korrekturkennzeichnungen
            cdt_Mitarbeiter
            cdt_Nachweis
            cdt_Natura2000
            cdt_Quartiertyp
            cdt_Quelle
            cdt_Reproduktion
            cdt_Sammlung
            cdt_Schutz
            cdt_Stadium
            cdt_Substrat
            cdt_SubstratZustand
            cdt_TierartengruppenArt
            cdt_Verhalten
            cdt_Verwendung
            cdt_Wuchsstelle
        End Enum

        ''' <summary>
        ''' Query and column names of one list type. Definieren builds a new one on each call; only
        ''' the loaded tables are cached.
        ''' </summary>
        Private Class Definition
            Public Sql As String
            Public Value As String
            Public Display As String
            ''' <summary>Column holding the category (1-7), filtered when a category is given; "" = none.</summary>
            Public Kategorie As String = ""
        End Class

        Private ReadOnly _App As clsApplication
        ''' <summary>
        ''' Base table per list type, loaded on first use. StdDataTable hands out copies, so changes
        ''' callers make never reach the cache.
        ''' </summary>
        Private ReadOnly _Cache As New Dictionary(Of eComboDatasetTyp, DataTable)

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        Private Shared Function Def(Sql As String, Value As String, Display As String, Optional Kategorie As String = "") As Definition
            Return New Definition With {.Sql = Sql, .Value = Value, .Display = Display, .Kategorie = Kategorie}
        End Function

        Private Shared Function Einfach(Table As String, Value As String, Display As String, Optional Kategorie As String = "") As Definition
            ' Example: Einfach("tblOrtstypen", "ID_Ortstyp", "Ortstyp") gives "SELECT * FROM
            ' tblOrtstypen ORDER BY Ortstyp", with the whole table sorted by its text column.
            Return Def("SELECT * FROM " & Table & " ORDER BY " & Display, Value, Display, Kategorie)
        End Function

        Private Shared Function Definieren(Typ As eComboDatasetTyp) As Definition
            Select Case Typ
                Case eComboDatasetTyp.Artengruppe_Standard, eComboDatasetTyp.ListSearch_Artengruppen, eComboDatasetTyp.cdt_TierartengruppenArt
                    ' Combines normal and special species groups in one list. A normal group 3
                    ' gets the key "3|0" and a special group 7 gets "0|7", so keys stay unique
                    ' across both tables; ORDER BY 4 sorts by the fourth column, Gruppe.
                    Return Def("SELECT ID_Gruppe || '|0' AS ID_Key, ID_Gruppe, 0 AS ID_SpezielleGruppe, Artengruppe AS Gruppe, 'Artengruppe' AS Typ, ID_Kategorie FROM tblArtengruppen " &
                               "UNION ALL SELECT '0|' || ID_SpezielleGruppe, 0, ID_SpezielleGruppe, Artengruppe, 'Spezielle Artengruppe', ID_Kategorie FROM tblSpezielleArtengruppen ORDER BY 4",
                               "ID_Key", "Gruppe", "ID_Kategorie")
                Case eComboDatasetTyp.Ortstyp : Return Einfach("tblOrtstypen", "ID_Ortstyp", "Ortstyp")
                Case eComboDatasetTyp.cdt_Accuracy : Return Einfach("tblGenauigkeiten", "ID_Genauigkeit", "Genauigkeit")
                Case eComboDatasetTyp.cdt_Atlas : Return Einfach("tblAtlas", "GUID_Atlas", "Atlas")
                ' The observer and staff lists leave out rows flagged as deleted.
                Case eComboDatasetTyp.cdt_Beobachter : Return Def("SELECT * FROM tblBeobachter WHERE Flag_Deleted=0 ORDER BY Beobachter", "GUID_Beobachter", "Beobachter")
                Case eComboDatasetTyp.cdt_DBHerkunft : Return Einfach("tblDBHerkunft", "ID_DBHerkunft", "DBHerkunft")
                Case eComboDatasetTyp.cdt_ELTKategorie : Return Einfach("tblELTKategorien", "ID_ELTKategorie", "ELTKategorie")
                Case eComboDatasetTyp.cdt_Erweiterung : Return Einfach("tblErweiterungen", "ID_AddIn", "Erweiterung")
                Case eComboDatasetTyp.cdt_Gefaehrdungsgrad : Return Einfach("tblGefaehrdungsgrade", "ID_Gefaehrdungsgrad", "Gefaehrdungsgrad")
                Case eComboDatasetTyp.cdt_Geschlecht : Return Einfach("tblGeschlechter", "ID_Geschlecht", "Geschlecht")
                Case eComboDatasetTyp.cdt_Herkunft : Return Einfach("tblHerkunft", "GUID_Herkunft", "Herkunft")
                Case eComboDatasetTyp.cdt_KorrekturTyp : Return Einfach("tblKorrekturTypen", "ID_Korrekturtyp", "Korrekturtyp")
                Case eComboDatasetTyp.cdt_Korrekturkennzeichnungen : Return Einfach("tblKorrekturkennzeichnungen", "ID_Korrekturkennzeichnung", "Korrekturkennzeichnung")
                Case eComboDatasetTyp.cdt_Mitarbeiter : Return Def("SELECT GUID_User, UserName, Login FROM tblUser WHERE Flag_Deleted=0 ORDER BY UserName", "GUID_User", "UserName")
                ' Only Nachweis, Reproduktion, Stadium and Verhalten, plus the group lists, name a
                ' category column; for every other list an ID_Kategorie argument has no effect.
                Case eComboDatasetTyp.cdt_Nachweis : Return Einfach("tblNachweistypen", "ID_Nachweistyp", "Nachweistyp", "ID_Kategorie")
                Case eComboDatasetTyp.cdt_Natura2000 : Return Einfach("tblNatura2000", "ID_Natura2000", "Natura2000")
                Case eComboDatasetTyp.cdt_Quartiertyp : Return Einfach("tblQuartiertypen", "ID_Quartiertyp", "Quartiertyp")
                Case eComboDatasetTyp.cdt_Quelle : Return Einfach("tblQuellen", "GUID_Quelle", "Quelle")
                Case eComboDatasetTyp.cdt_Reproduktion : Return Einfach("tblReproduktion", "ID_Reproduktion", "Reproduktion", "ID_Kategorie")
                Case eComboDatasetTyp.cdt_Sammlung : Return Einfach("tblSammlungen", "GUID_Sammlung", "Sammlung")
                Case eComboDatasetTyp.cdt_Schutz : Return Einfach("tblSchutz", "ID_Schutz", "Schutz")
                Case eComboDatasetTyp.cdt_Stadium : Return Einfach("tblStadien", "ID_Stadium", "Stadium", "ID_Kategorie")
                Case eComboDatasetTyp.cdt_Substrat : Return Einfach("tblSubstrate", "ID_Substrat", "Substrat")
                Case eComboDatasetTyp.cdt_SubstratZustand : Return Einfach("tblSubstratZustaende", "ID_SubstratZustand", "SubstratZustand")
                Case eComboDatasetTyp.cdt_Verhalten : Return Einfach("tblVerhalten", "ID_Verhalten", "Verhalten", "ID_Kategorie")
                Case eComboDatasetTyp.cdt_Verwendung : Return Einfach("tblVerwendungen", "ID_Verwendung", "Verwendung")
                Case eComboDatasetTyp.cdt_Wuchsstelle : Return Einfach("tblWuchsstellen", "ID_Wuchsstelle", "Wuchsstelle")
                Case Else
                    ' Alle and any type without a case end here with an ArgumentException, also
                    ' when called from ValueMember or DisplayMember.
                    Throw New ArgumentException("Für die Auswahlliste " & Typ.ToString & " gibt es keine Daten.")
            End Select
        End Function

        Public Function ValueMember(Typ As eComboDatasetTyp) As String
            ' Builds the definition anew and reads only its column name, without touching the
            ' database or the cache.
            Return Definieren(Typ).Value
        End Function

        Public Function DisplayMember(Typ As eComboDatasetTyp) As String
            Return Definieren(Typ).Display
        End Function

        ''' <summary>Forgets the cached data of a list (Alle = of all lists).</summary>
        Public Sub Refresh(Typ As eComboDatasetTyp)
            ' Removing a type that is not cached does nothing; the next StdDataTable call reloads
            ' the list from the database.
            If Typ = eComboDatasetTyp.Alle Then _Cache.Clear() Else _Cache.Remove(Typ)
        End Sub

        ''' <summary>
        ''' A copy of the list's table. WithEmptyRow adds a first row (STDTableRow 0) with the text
        ''' AllItemText (or empty); ID_Kategorie (when &gt; 0) keeps the rows of that category; RowFilter
        ''' is a DataView filter on the table's columns.
        ''' </summary>
        Public Function StdDataTable(Typ As eComboDatasetTyp, WithEmptyRow As Boolean, Optional ID_Kategorie As Integer = 0, Optional ID_AddIn As Object = Nothing,
                                     Optional RowFilter As String = "", Optional AllItemText As String = "") As DataTable
            ' Returns Nothing before the type is checked, so callers must handle Nothing, and an
            ' unknown type then also gives Nothing instead of throwing.
            If _App.Database.OLEDBConnection Is Nothing Then Return Nothing
            Dim oDef As Definition = Definieren(Typ)
            Dim dtBasis As DataTable = Nothing
            If Not _Cache.TryGetValue(Typ, dtBasis) Then
                ' Loaded only once; later changes in the database are not seen until Refresh drops
                ' this entry.
                dtBasis = _App.Database.GetDataset(oDef.Sql).Tables(0)
                If Not dtBasis.Columns.Contains("STDTableRow") Then
                    ' DefaultValue covers rows added later; the loop sets the existing rows, since
                    ' a default applies only to new rows. A query that already returns STDTableRow
                    ' keeps its own values.
                    dtBasis.Columns.Add("STDTableRow", GetType(Integer)).DefaultValue = 1
                    For Each r As DataRow In dtBasis.Rows
                        r("STDTableRow") = 1
                    Next
                End If
                ' Marks all rows Unchanged, so filling in the column leaves no pending changes in
                ' the cache or in its copies.
                dtBasis.AcceptChanges()
                _Cache(Typ) = dtBasis
            End If

            Dim sFilter As New List(Of String)
            ' Example: ID_Kategorie 3 on the Stadium list gives "(ID_Kategorie=3 OR
            ' ID_Kategorie=0)", so rows of category 0 show in every category.
            If ID_Kategorie > 0 AndAlso oDef.Kategorie <> "" Then sFilter.Add("(" & oDef.Kategorie & "=" & ID_Kategorie & " OR " & oDef.Kategorie & "=0)")
            ' RowFilter uses DataView expression syntax on the columns of the list's query; the
            ' parentheses keep an OR in it from escaping the AND.
            If If(RowFilter, "").Trim <> "" Then sFilter.Add("(" & RowFilter & ")")
            Dim dt As DataTable
            If sFilter.Count > 0 Then
                ' ToTable builds a new table from the matching rows and leaves the cached one
                ' untouched; the empty sort keeps the query's order.
                dt = New DataView(dtBasis, String.Join(" AND ", sFilter), "", DataViewRowState.CurrentRows).ToTable()
            Else
                ' Copy also keeps the cached table apart from what the caller receives.
                dt = dtBasis.Copy()
            End If

            If WithEmptyRow Then
                Dim r As DataRow = dt.NewRow()
                r("STDTableRow") = 0
                ' AllItemText is set only on a string display column; any other display column
                ' stays DBNull.
                If dt.Columns(oDef.Display).DataType Is GetType(String) Then r(oDef.Display) = If(AllItemText, "")
                Dim tValue As Type = dt.Columns(oDef.Value).DataType
                ' The value becomes "" for a text key and zero converted to the column type for a
                ' value type, so an integer ID gets 0; other types stay DBNull.
                If tValue Is GetType(String) Then
                    r(oDef.Value) = ""
                ElseIf tValue.IsValueType Then
                    r(oDef.Value) = Convert.ChangeType(0, tValue)
                End If
                ' The empty row goes first, ahead of the query's sorted rows.
                dt.Rows.InsertAt(r, 0)
            End If
            ' Accepting the changes leaves the inserted row as Unchanged, like the rest of the
            ' rows.
            dt.AcceptChanges()
            Return dt
        End Function

    End Class

End Namespace
