Imports System.Reflection
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' A row of one table, identified by a key column. The public read/write properties of the
    ''' derived class whose names are columns of the table are loaded from and stored to the row;
    ''' columns the table lacks are left out.
    ''' </summary>
    Public MustInherit Class clsDatensatz

        ''' <summary>
        ''' Shared with the derived classes, which use it to load other rows (clsOrt in
        ''' Set_GUID_Ort) and to run their own DbExecute calls in Store overrides. Laden, Store and
        ''' the error log all go through it.
        ''' </summary>
        Protected ReadOnly _App As clsApplication
        ''' <summary>
        ''' The table and key names are put into the SQL text of Laden and Store exactly as given,
        ''' not as parameters. They must therefore be names the database accepts as they stand.
        ''' </summary>
        Private ReadOnly _Tabelle As String
        Private ReadOnly _Schluessel As String
        ''' <summary>
        ''' Decides whether Store issues UPDATE (True) or INSERT (False). Laden sets it and a
        ''' successful INSERT sets it. A failed or empty load leaves it False, so the next Store
        ''' inserts.
        ''' </summary>
        Private _Vorhanden As Boolean
        ''' <summary>Further column values stored with the row (for columns without a property).</summary>
        Protected ReadOnly Zusatz As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Derived constructors call this and then set their key property before calling Laden. The
        ''' key therefore survives even when no row is found, and a later Store inserts under that
        ''' key.
        ''' </summary>
        Protected Sub New(oApp As clsApplication, Tabelle As String, Schluessel As String)
            _App = oApp
            _Tabelle = Tabelle
            _Schluessel = Schluessel
        End Sub

        ''' <summary>
        ''' Selects the properties that map to columns: public, instance, readable and writable, not
        ''' indexed, and of a primitive, enum, String, Date, Decimal or Object type. Double and
        ''' Boolean count as primitive. Read-only properties such as clsOrt.Details or DisplayText
        ''' fall out, as does the protected Vorhanden.
        ''' </summary>
        Private Function Felder() As IEnumerable(Of PropertyInfo)
            Return Me.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(
                Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters.Length = 0 AndAlso
                            (p.PropertyType.IsPrimitive OrElse p.PropertyType.IsEnum OrElse p.PropertyType Is GetType(String) OrElse
                             p.PropertyType Is GetType(Date) OrElse p.PropertyType Is GetType(Decimal) OrElse p.PropertyType Is GetType(Object)))
        End Function

        ''' <summary>True when the row was found by Laden or written by Store.</summary>
        Protected ReadOnly Property Vorhanden As Boolean
            Get
                Return _Vorhanden
            End Get
        End Property

        ''' <summary>Loads the row with the key value; False when there is none.</summary>
        Protected Function Laden(Schluesselwert As Object) As Boolean
            ' Cleared first so that every early return below leaves the record marked as new.
            _Vorhanden = False
            ' A Nothing key or one whose text is empty returns False without querying.
            If Schluesselwert Is Nothing OrElse Schluesselwert.ToString = "" Then Return False
            Dim dt As DataTable
            ' Any failure of the query, for example a missing table, is treated like a row that is
            ' not there.
            Try
                dt = DbQuery(_App, "SELECT * FROM " & _Tabelle & " WHERE " & _Schluessel & "=@k", "@k", Schluesselwert)
            Catch
                Return False
            End Try
            ' No row means False, and properties keep the values the constructor gave them.
            If dt.Rows.Count = 0 Then Return False
            ' Only the first row is read, even if the key matched several.
            Dim r = dt.Rows(0)
            For Each p In Felder()
                ' Properties without a column, and columns holding DBNull, are skipped, so those
                ' properties keep their initial values, for example "" from the initializers.
                If Not dt.Columns.Contains(p.Name) OrElse r.IsNull(p.Name) Then Continue For
                ' The conversion is guarded per property: a value that does not convert leaves
                ' just that property unchanged, and loading goes on with the next one.
                Try
                    Dim v = r(p.Name)
                    If p.PropertyType.IsEnum Then
                        ' Enums are stored as integers. A column value of 2 becomes the enum
                        ' member with value 2, whether or not such a member is defined.
                        p.SetValue(Me, [Enum].ToObject(p.PropertyType, Convert.ToInt32(v)))
                    ElseIf p.PropertyType Is GetType(Object) Then
                        ' Object properties take the column value as it comes from the DataRow,
                        ' without conversion.
                        p.SetValue(Me, v)
                    Else
                        ' With the invariant culture, an integer column value of 1 converts to
                        ' True for a Boolean property. This is the reverse of the 1/0 that Store
                        ' writes for Booleans.
                        p.SetValue(Me, Convert.ChangeType(v, p.PropertyType, Globalization.CultureInfo.InvariantCulture))
                    End If
                Catch
                End Try
            Next
            ' The row counts as found even when some properties could not be converted.
            _Vorhanden = True
            Return True
        End Function

        ''' <summary>Inserts or updates the row; False when the table is missing or the write fails.</summary>
        Public Overridable Function Store() As Boolean
            Try
                ' The table's column list decides which values are written. An empty list is taken
                ' to mean the table does not exist.
                Dim Spalten = DbColumns(_App, _Tabelle)
                If Spalten.Count = 0 Then Return False
                Dim Namen As New List(Of String)
                Dim Parameter As New List(Of Object)
                Dim Schluesselwert As Object = Nothing
                ' Namen collects the column names. Parameter collects flat name/value pairs:
                ' "@p1", value1, "@p2", value2, and so on, in the same order.
                For Each p In Felder()
                    If Not Spalten.Contains(p.Name) Then Continue For
                    Dim v = p.GetValue(Me)
                    ' Booleans are written as 1/0, and Laden turns them back with
                    ' Convert.ChangeType.
                    If TypeOf v Is Boolean Then v = If(CBool(v), 1, 0)
                    ' Enums are written as their integer value, the counterpart of the enum branch
                    ' in Laden.
                    If p.PropertyType.IsEnum Then v = Convert.ToInt32(v)
                    ' The key column is compared without regard to case and goes into @k instead
                    ' of the SET/column list. If no property matches the key name, @k is Nothing.
                    If p.Name.Equals(_Schluessel, StringComparison.OrdinalIgnoreCase) Then Schluesselwert = v : Continue For
                    Namen.Add(p.Name)
                    ' The parameter number is the count after adding, so it is 1-based. It matches
                    ' the i + 1 used when the SQL is built: with columns Jahr and ID_Art you get
                    ' @p1 and @p2.
                    Parameter.Add("@p" & Namen.Count) : Parameter.Add(v)
                Next
                ' Extra values are written only for columns the table has and no property already
                ' supplied. The property wins on a name clash, and the clash test ignores case.
                For Each kv In Zusatz
                    If Not Spalten.Contains(kv.Key) OrElse Namen.Contains(kv.Key, StringComparer.OrdinalIgnoreCase) Then Continue For
                    Namen.Add(kv.Key)
                    Parameter.Add("@p" & Namen.Count) : Parameter.Add(kv.Value)
                Next
                ' @k goes last because the SQL below refers to it by name, not by position.
                Parameter.Add("@k") : Parameter.Add(Schluesselwert)
                If _Vorhanden Then
                    ' For Namen = {Jahr, ID_Art} on tblDaten this gives UPDATE tblDaten SET
                    ' Jahr=@p1, ID_Art=@p2 WHERE GUID_Daten=@k.
                    DbExecute(_App, "UPDATE " & _Tabelle & " SET " & String.Join(", ", Namen.Select(Function(n, i) n & "=@p" & (i + 1))) &
                              " WHERE " & _Schluessel & "=@k", Parameter.ToArray)
                Else
                    ' The key column comes first. For the same example this gives INSERT INTO
                    ' tblDaten (GUID_Daten, Jahr, ID_Art) VALUES (@k, @p1, @p2).
                    DbExecute(_App, "INSERT INTO " & _Tabelle & " (" & _Schluessel & String.Concat(Namen.Select(Function(n) ", " & n)) & ") VALUES (@k" &
                              String.Concat(Namen.Select(Function(n, i) ", @p" & (i + 1))) & ")", Parameter.ToArray)
                    ' From now on the same object updates instead of inserting again.
                    _Vorhanden = True
                End If
                Return True
            Catch ex As Exception
                ' The message is logged and False is returned. If the INSERT failed, _Vorhanden
                ' stays False, so a retry inserts again.
                _App.AddErrorLog(ex.Message, "MultiBaseCS", Me.GetType.Name, "Store", 0, 0, "", False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds an upper-case GUID in braces, 38 characters: the 36-character hyphenated form
        ''' plus the two braces.
        ''' </summary>
        Protected Shared Function NeueGUID() As String
            Return "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        End Function

    End Class

    ''' <summary>A species (tblArten).</summary>
    Public Class clsArt
        Inherits clsDatensatz

        Public Property ID_Art As Integer
        Public Property Art_Deutsch As String = ""
        Public Property Art_Wissenschaftlich As String = ""
        Public Property Art_Wissenschaftlich_Autor As String = ""
        Public Property Art_Subgenus As String = ""
        Public Property Art_Subgenus_Autor As String = ""

        Public Sub New(oApp As clsApplication, ID As Integer)
            MyBase.New(oApp, "tblArten", "ID_Art")
            ' Set before Laden so an ID with no row is still the key for a later INSERT.
            ID_Art = ID
            Laden(ID)
        End Sub

        ''' <summary>"German name (scientific name)", or the one that is set.</summary>
        Public ReadOnly Property DisplayText As String
            Get
                ' Both names set: "German (scientific)". Neither set: "Art " plus the ID, for
                ' example "Art 12". Exactly one set: that one alone, because concatenating with ""
                ' leaves it unchanged.
                If Art_Deutsch <> "" AndAlso Art_Wissenschaftlich <> "" Then Return Art_Deutsch & " (" & Art_Wissenschaftlich & ")"
                If Art_Deutsch & Art_Wissenschaftlich = "" Then Return "Art " & ID_Art
                Return Art_Deutsch & Art_Wissenschaftlich
            End Get
        End Property

    End Class

    ''' <summary>An observation (tblDaten).</summary>
    Public Class clsBeobachtung
        Inherits clsDatensatz

        Public Property GUID_Daten As String
        Public Property GUID_Import As String = ""
        Public Property Jahr As Integer
        Public Property ID_Art As Integer
        Public Property ID_Reproduktion As Integer
        Public Property ID_AddIn As Integer
        Public Property Merkmal As String = ""
        Public Property xWGS84 As Double
        Public Property yWGS84 As Double

        ''' <summary>
        ''' Unlike clsOrt or clsTextbaustein, no GUID is generated here: an empty GUID makes Laden
        ''' return False and the key stays empty.
        ''' </summary>
        Public Sub New(oApp As clsApplication, GUID As String)
            MyBase.New(oApp, "tblDaten", "GUID_Daten")
            GUID_Daten = GUID
            Laden(GUID)
        End Sub

        ''' <summary>Assigns the place; with TakeCoordinates its WGS 84 point is copied as well.</summary>
        Public Sub Set_GUID_Ort(GUID As String, TakeCoordinates As Boolean)
            ' There is no GUID_Ort property here, so the value goes through Zusatz. Store writes
            ' it only if tblDaten has a GUID_Ort column.
            Zusatz("GUID_Ort") = GUID
            If Not TakeCoordinates Then Return
            ' Loads the place to read its point. If the place is not found, its coordinates are
            ' still the Double default 0, and those are copied.
            Dim Ort As New clsOrt(_App, GUID, True)
            xWGS84 = Ort.xWGS84
            yWGS84 = Ort.yWGS84
        End Sub

        ''' <summary>
        ''' Whether this inserts or updates follows from whether the constructor found the row, not
        ''' from the argument.
        ''' </summary>
        Public Overloads Function Store(IsNew As Boolean) As Boolean
            Return MyBase.Store()
        End Function

    End Class

    ''' <summary>A text block of the letters (tblTextbausteine).</summary>
    Public Class clsTextbaustein
        Inherits clsDatensatz

        Public Property GUID_Textbaustein As String
        Public Property ID_Brieftyp As Integer
        Public Property Bezeichnung As String = ""
        Public Property ID_Sort As Integer
        Public Property Content_German As String = ""
        Public Property Content_English As String = ""
        Public Property Content_French As String = ""
        Public Property Content_Spanish As String = ""
        ''' <summary>
        ''' Defaults to True, so a new record is written with 1 unless the caller changes it.
        ''' </summary>
        Public Property Flag_Visible As Boolean = True
        Public Property Flag_Bold As Boolean
        Public Property Flag_Italic As Boolean
        Public Property Flag_Underline As Boolean

        Public Sub New(oApp As clsApplication, GUID As String)
            MyBase.New(oApp, "tblTextbausteine", "GUID_Textbaustein")
            ' An empty GUID gets a fresh one. Laden then finds nothing and the first Store
            ' inserts.
            GUID_Textbaustein = If(String.IsNullOrEmpty(GUID), NeueGUID(), GUID)
            Laden(GUID_Textbaustein)
        End Sub

    End Class

    ''' <summary>A place (tblGeometrie) with its place types (tblGeometrieOrtstypen) and detail values (tblGeometrieDetails).</summary>
    Public Class clsOrt
        Inherits clsDatensatz

        ''' <summary>Detail values of a place by field id (ID_UF).</summary>
        Public Class clsOrtDetails
            ''' <summary>
            ''' Values by ID_UF, kept as text.
            ''' </summary>
            Friend ReadOnly Werte As New Dictionary(Of Integer, String)
            ''' <summary>
            ''' IDs whose stored rows Store must remove. Add and Delete each take the ID out of the
            ''' other collection, so an ID is never in both.
            ''' </summary>
            Friend ReadOnly Geloescht As New HashSet(Of Integer)
            Public Sub Add(ID_UF As Integer, Wert As Object, ID_Sort As Integer)
                ' Nothing is kept as "", so a detail row is still written for that ID.
                Werte(ID_UF) = If(Wert Is Nothing, "", Wert.ToString)
                Geloescht.Remove(ID_UF)
            End Sub
            Public Sub Delete(ID_UF As Integer)
                Werte.Remove(ID_UF)
                Geloescht.Add(ID_UF)
            End Sub
        End Class

        ''' <summary>
        ''' Place type IDs to link on Store, without duplicates. This list is only ever added to.
        ''' </summary>
        Private ReadOnly _Ortstypen As New List(Of Integer)

        Public Property GUID_Ort As String
        Public Property GUID_Parent As String = ""
        Public Property GUID_Import As String = ""
        Public Property Ortsbezeichnung As String = ""
        Public Property Synonyme As String = ""
        Public Property Nummer As String = ""
        Public Property ID_Ort_FFH_BfN As String
        Public Property ID_Ort_FFH_Land As String = ""
        Public Property ID_LRT_FFH_BfN As String = ""
        Public Property Flag_FFHZeitraum_5 As Boolean
        Public Property ID_LageFFHGebiet As Integer
        Public Property xWGS84 As Double
        Public Property yWGS84 As Double
        ''' <summary>
        ''' Read-only, so Felder skips it and it is written only by Store(IsCheck) into
        ''' tblGeometrieDetails.
        ''' </summary>
        Public ReadOnly Property Details As New clsOrtDetails

        Public Sub New(oApp As clsApplication, GUID As String, IsReadOnly As Boolean)
            MyBase.New(oApp, "tblGeometrie", "GUID_Ort")
            ' An empty GUID becomes a new one, so the object describes a new place that Store
            ' inserts.
            GUID_Ort = If(String.IsNullOrEmpty(GUID), NeueGUID(), GUID)
            Laden(GUID_Ort)
        End Sub

        ''' <summary>Sets the point of the place; only WGS 84 (EPSG 4326) coordinates are taken.</summary>
        Public Sub SetNewOrt(X As Double, Y As Double, EPSG As Integer, Geometrie As Object)
            ' Any other EPSG code raises NotSupportedException and leaves the point as it was.
            If EPSG <> 4326 Then Throw New NotSupportedException("Koordinaten im EPSG " & EPSG & " können hier nicht übernommen werden; bitte WGS 84 (EPSG 4326) verwenden.")
            xWGS84 = X
            yWGS84 = Y
        End Sub

        Public Sub Mapping_ID_Ortstyp_Add(ID_Ortstyp As Integer)
            ' A type already in the list is not added twice, so Store writes one link per type.
            If Not _Ortstypen.Contains(ID_Ortstyp) Then _Ortstypen.Add(ID_Ortstyp)
        End Sub

        Public Overloads Function Store(IsCheck As Boolean) As Boolean
            ' The link tables are touched only after the place row itself was written.
            If Not MyBase.Store() Then Return False
            Try
                If DbHasTable(_App, "tblGeometrieOrtstypen") Then
                    ' Each type is deleted and then inserted, so repeated Store calls leave one
                    ' row per place and type.
                    For Each t In _Ortstypen
                        DbExecute(_App, "DELETE FROM tblGeometrieOrtstypen WHERE GUID_Ort=@g AND ID_Ortstyp=@t", "@g", GUID_Ort, "@t", t)
                        DbExecute(_App, "INSERT INTO tblGeometrieOrtstypen (GUID_Ort, ID_Ortstyp) VALUES (@g, @t)", "@g", GUID_Ort, "@t", t)
                    Next
                End If
                If DbHasTable(_App, "tblGeometrieDetails") Then
                    ' Both removed and current IDs are deleted first, and then the current values
                    ' are inserted. For example, Werte {5:"a"} with Geloescht {7} deletes 7 and 5,
                    ' then inserts 5 = "a".
                    For Each id In Details.Geloescht.Concat(Details.Werte.Keys)
                        DbExecute(_App, "DELETE FROM tblGeometrieDetails WHERE GUID_Ort=@g AND ID_UF=@u", "@g", GUID_Ort, "@u", id)
                    Next
                    For Each kv In Details.Werte
                        DbExecute(_App, "INSERT INTO tblGeometrieDetails (GUID_Ort, ID_UF, Wert) VALUES (@g, @u, @w)", "@g", GUID_Ort, "@u", kv.Key, "@w", kv.Value)
                    Next
                End If
                Return True
            Catch ex As Exception
                ' A failure here returns False although the place row from MyBase.Store is already
                ' written.
                _App.AddErrorLog(ex.Message, "MultiBaseCS", "clsOrt", "Store", 0, 0, "", False)
                Return False
            End Try
        End Function

    End Class

    ''' <summary>A criterion of the FFH habitat type rating (tblFFHKBSLRT).</summary>
    Public Class clsFFHKBSLRTItem
        Inherits clsDatensatz

        Public Property ID_KBSLRT As Integer
        ''' <summary>
        ''' Stored as an integer and loaded through the enum branches of Laden and Store.
        ''' </summary>
        Public Property ID_DataType As eFFHDataType
        Public Property ID_LRTArtenliste As Integer
        Public Property ID_LRT As Integer

        Public Sub New(oApp As clsApplication, ID As Integer)
            MyBase.New(oApp, "tblFFHKBSLRT", "ID_KBSLRT")
            ID_KBSLRT = ID
            Laden(ID)
        End Sub

    End Class

    ''' <summary>The value of one criterion of an FFH habitat type rating of a place and year (tblFFHLRTBewertungen; species in tblFFHLRTBewertungenArten).</summary>
    Public Class clsFFHLRTBewertung
        Inherits clsDatensatz

        ''' <summary>
        ''' Species IDs for tblFFHLRTBewertungenArten, without duplicates.
        ''' </summary>
        Private ReadOnly _Arten As New List(Of Integer)

        Public Property GUID_LRTBewertung As String
        Public Property ID_KBSLRT As Integer
        Public Property ID_LRT As Integer
        Public Property GUID_Import As String = ""
        Public Property GUID_Ort As String = ""
        Public Property Jahr As Integer
        Public Property Wert As String = ""
        Public Property Wert_String As String = ""
        Public Property Wert_Double As Double
        Public Property Wert_Long As Long
        Public Property Bewertung As Integer
        Public Property Bewertung_Gutachterlich As Integer
        Public Property Gutachterlich_Begruendung As String = ""

        Public Sub New(oApp As clsApplication, GUID As String)
            MyBase.New(oApp, "tblFFHLRTBewertungen", "GUID_LRTBewertung")
            ' An empty GUID gets a new one, so the rating is inserted on the first Store.
            GUID_LRTBewertung = If(String.IsNullOrEmpty(GUID), NeueGUID(), GUID)
            Laden(GUID_LRTBewertung)
        End Sub

        Public Sub Mapping_Arten_Add(ID_LRTArt As Integer)
            If Not _Arten.Contains(ID_LRTArt) Then _Arten.Add(ID_LRTArt)
        End Sub

        ''' <summary>Reads the stored values again.</summary>
        Public Sub RealodData()
            ' Columns that are now NULL leave their properties unchanged rather than reset. If the
            ' row is gone, the record becomes new again and the next Store inserts.
            Laden(GUID_LRTBewertung)
        End Sub

        ''' <summary>
        ''' An override, so a call through a clsDatensatz reference also writes the species links.
        ''' </summary>
        Public Overrides Function Store() As Boolean
            If Not MyBase.Store() Then Return False
            ' With no species added, existing species rows are left as they are. Otherwise they
            ' are all replaced by the list. Exceptions from these calls are not caught here and
            ' reach the caller.
            If _Arten.Count > 0 AndAlso DbHasTable(_App, "tblFFHLRTBewertungenArten") Then
                DbExecute(_App, "DELETE FROM tblFFHLRTBewertungenArten WHERE GUID_LRTBewertung=@g", "@g", GUID_LRTBewertung)
                For Each a In _Arten
                    DbExecute(_App, "INSERT INTO tblFFHLRTBewertungenArten (GUID_LRTBewertung, ID_LRTArt) VALUES (@g, @a)", "@g", GUID_LRTBewertung, "@a", a)
                Next
            End If
            Return True
        End Function

    End Class

    ''' <summary>The FFH study areas of a species: the places rated for it, with their rating per year (tblFFHBewertungen).</summary>
    Public Class clsFFHMonitoring

        Public Class clsFFHUG_Art
            ''' <summary>
            ''' Rating by year for this place.
            ''' </summary>
            Friend ReadOnly Bewertungen As New Dictionary(Of Integer, Integer)
            Public Property Ort As clsOrt
            ''' <summary>Rating 1..3 (A/B/C) of the year, Nothing when there is none.</summary>
            Public Function Bewertung_Art_Pro_Jahr(Jahr As Integer) As Object
                ' Returns the rating as a boxed Integer, or Nothing for a year without one.
                If Bewertungen.ContainsKey(Jahr) Then Return Bewertungen(Jahr)
                Return Nothing
            End Function
        End Class

        Public ReadOnly Property FFHUGs_Art As New List(Of clsFFHUG_Art)

        Public Sub New(oApp As clsApplication, ID_Art As Integer, Mode As eFFHMode)
            ' Each place GUID from the query becomes one entry, with its clsOrt loaded from
            ' tblGeometrie.
            For Each g In FFHBewertungen(oApp, "ID_Art", ID_Art)
                Dim UG As New clsFFHUG_Art With {.Ort = New clsOrt(oApp, g.Key, True)}
                For Each j In g.Value
                    UG.Bewertungen(j.Key) = j.Value
                Next
                FFHUGs_Art.Add(UG)
            Next
        End Sub

        ''' <summary>Ratings by place and year of a species (Feld ID_Art) or habitat type (Feld ID_LRT).</summary>
        Friend Shared Function FFHBewertungen(oApp As clsApplication, Feld As String, ID As Integer) As Dictionary(Of String, Dictionary(Of Integer, Integer))
            ' Outer key: place GUID; inner: year to rating. A missing table gives an empty result
            ' and no query.
            Dim Ergebnis As New Dictionary(Of String, Dictionary(Of Integer, Integer))
            If Not DbHasTable(oApp, "tblFFHBewertungen") Then Return Ergebnis
            ' Feld goes into the SQL text as given. In this file it is only "ID_Art" or "ID_LRT".
            For Each r As DataRow In DbQuery(oApp, "SELECT GUID_Ort, Jahr, Bewertung FROM tblFFHBewertungen WHERE " & Feld & "=@id ORDER BY GUID_Ort, Jahr", "@id", ID).Rows
                Dim g As String = r(0).ToString
                ' The place gets an entry even when its year or rating is NULL, so a place can
                ' appear with no years.
                If Not Ergebnis.ContainsKey(g) Then Ergebnis(g) = New Dictionary(Of Integer, Integer)
                ' Rows with a NULL year or rating are skipped. For a year that occurs twice for
                ' the same place, the later row wins.
                If Not r.IsNull(1) AndAlso Not r.IsNull(2) Then Ergebnis(g)(Convert.ToInt32(r(1))) = Convert.ToInt32(r(2))
            Next
            Return Ergebnis
        End Function

    End Class

    ''' <summary>The FFH study areas of a habitat type with their rating per year (tblFFHBewertungen).</summary>
    Public Class clsFFHLRTMonitoring

        Public Class clsFFHUG_LRT
            Friend ReadOnly Bewertungen As New Dictionary(Of Integer, Integer)
            Public Property Ort As clsOrt
            Public Function Bewertung_LRT_Pro_Jahr(Jahr As Integer) As Object
                If Bewertungen.ContainsKey(Jahr) Then Return Bewertungen(Jahr)
                Return Nothing
            End Function
        End Class

        Public ReadOnly Property FFHUGs_LRT As New List(Of clsFFHUG_LRT)

        Public Sub New(oApp As clsApplication, ID_LRT As Integer, Mode As eFFHMode)
            ' Uses the same query as the species monitoring, filtered on ID_LRT.
            For Each g In clsFFHMonitoring.FFHBewertungen(oApp, "ID_LRT", ID_LRT)
                Dim UG As New clsFFHUG_LRT With {.Ort = New clsOrt(oApp, g.Key, True)}
                For Each j In g.Value
                    UG.Bewertungen(j.Key) = j.Value
                Next
                FFHUGs_LRT.Add(UG)
            Next
        End Sub

    End Class

End Namespace
