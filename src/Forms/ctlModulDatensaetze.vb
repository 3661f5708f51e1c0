' Base of the record modules (add-in records, wolf monitoring, fish register, BatBase, BirdBase):
' their records are rows of tblDaten with the module's ID_AddIn, shown and edited in the grid.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms

    Public Class ctlModulDatensaetze
        Inherits ctlModulListe

        Public Event ShowDatensatz(GUID_Daten As String)
        Public Event IsWriteProtectedChanged()
        Public Event BeobachtungChanged()
        Public Event IsPreserveOrtChanged()

        Private Const cSpalten As String = "GUID_Daten, ID_AddIn, GUID_Group, GUID_Ort, ID_Art, Datum, Anzahl, Ringnummer, Flag_Wiederfund, Bemerkung"
        Private Shared ReadOnly cSchreibbar() As String = {"ID_AddIn", "GUID_Group", "GUID_Ort", "ID_Art", "Datum", "Anzahl", "Ringnummer", "Flag_Wiederfund", "Bemerkung"}
        Private _IsWriteProtected As Boolean
        Private _IsPreserveOrt As Boolean
        Private _Bedingung As String = ""
        Private _Werte() As Object = {}

        Public Sub New()
            Grid.ReadOnly = False
            Grid.MultiSelect = False
            ' the keys are not shown, the kind of record reads as its name
            NamenSpalte.Spalten(Grid, cSpalten, "GUID_Daten", "GUID_Group")
            NamenSpalte.Setze(Grid, "ID_AddIn", "Art des Datensatzes", [Enum].GetValues(GetType(clsEnums.eAddInType)).Cast(Of clsEnums.eAddInType).ToDictionary(Function(a) CInt(a).ToString, Function(a) clsEnums.GetEnumDescription(a)))
            Grid.Columns("ID_AddIn").Width = 240
            Menue("In der Eingabe öffnen", Sub() If Aktuell IsNot Nothing Then RaiseEvent ShowDatensatz(CStr(Aktuell("GUID_Daten"))))
        End Sub

        ''' <summary>ID_AddIn values of the module's records; the first one is given to new records.</summary>
        Protected Overridable Function AddIns() As Integer()
            Return {0}
        End Function

        ''' <summary>Loads the module's records that meet Bedingung (values bound as @p0, @p1, ...; "" = all); pending changes are stored first.</summary>
        Protected Sub Lade(Bedingung As String, ParamArray Werte() As Object)
            If Daten IsNot Nothing AndAlso Not _IsWriteProtected Then Store(False) ' pending changes are not dropped by a reload
            _Bedingung = Bedingung
            _Werte = Werte
            Dim Ids = AddIns()
            Dim Sql As String = "SELECT " & cSpalten & " FROM tblDaten WHERE ID_AddIn IN (" &
                String.Join(", ", Enumerable.Range(Werte.Length, Ids.Length).Select(Function(i) "@p" & i)) & ")" &
                If(Bedingung = "", "", " AND (" & Bedingung & ")") & " ORDER BY Datum, GUID_Daten"
            Zeige(clsModulDaten.Tabelle(_App, 0, Sql, Werte.Concat(Ids.Cast(Of Object)).ToArray()))
            ' species and place are chosen by name (the lists as they are now)
            NamenSpalte.Setze(Grid, "ID_Art", "Art", _App, NamenSpalte.cArten)
            NamenSpalte.Setze(Grid, "GUID_Ort", "Ort", _App, NamenSpalte.cOrte)
            Grid.ReadOnly = _IsWriteProtected
            RaiseEvent BeobachtungChanged()
        End Sub

        Public Sub RefreshData(Optional IsForce As Boolean = True)
            Dim Guid As String = If(Aktuell Is Nothing, "", CStr(Aktuell("GUID_Daten")))
            Lade(_Bedingung, _Werte)
            Gehe(Guid)
        End Sub

        Protected ReadOnly Property Aktuell As DataRow
            Get
                Dim R = TryCast(Grid.CurrentRow?.DataBoundItem, DataRowView)
                Return If(R Is Nothing OrElse R.Row.RowState = DataRowState.Deleted OrElse R.Row.RowState = DataRowState.Detached, Nothing, R.Row)
            End Get
        End Property

        Protected Function Zeilen() As IEnumerable(Of DataRow)
            If Daten Is Nothing Then Return New DataRow() {}
            Return Daten.Rows.Cast(Of DataRow).Where(Function(r) r.RowState <> DataRowState.Deleted)
        End Function

        Protected Sub Gehe(Index As Integer)
            If Index < 0 OrElse Index >= Grid.Rows.Count OrElse Grid.Columns.Count = 0 Then Return
            Dim Spalte = Grid.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.Visible)
            If Spalte IsNot Nothing Then Grid.CurrentCell = Grid.Rows(Index).Cells(Spalte.Index)
        End Sub

        Protected Sub Gehe(GUID_Daten As String)
            For Each Zeile As DataGridViewRow In Grid.Rows
                Dim R = TryCast(Zeile.DataBoundItem, DataRowView)
                If R IsNot Nothing AndAlso String.Equals(Convert.ToString(R("GUID_Daten")), GUID_Daten, StringComparison.OrdinalIgnoreCase) Then Gehe(Zeile.Index) : Return
            Next
        End Sub

        ''' <summary>Shows only the records at places whose name contains the text asked for ("" = all).</summary>
        Public Sub SearchOrt()
            Dim Text As String = InputBox("Ortsbezeichnung (Teil genügt, leer = alle):", "Ort suchen")
            If Text.Trim = "" Then Lade("") Else Lade("GUID_Ort IN (SELECT GUID_Ort FROM tblGeometrie WHERE Ortsbezeichnung LIKE @p0)", "%" & Text.Trim & "%")
        End Sub

        ''' <summary>Selects the first record whose GUID, ring number or remark contains Text. False = none.</summary>
        Protected Function Suche(Text As String) As Boolean
            For Each Zeile As DataGridViewRow In Grid.Rows
                Dim R = TryCast(Zeile.DataBoundItem, DataRowView)
                If R Is Nothing Then Continue For
                For Each Feld In {"GUID_Daten", "Ringnummer", "Bemerkung"}
                    If Convert.ToString(R(Feld)).IndexOf(Text, StringComparison.OrdinalIgnoreCase) >= 0 Then Gehe(Zeile.Index) : Return True
                Next
            Next
            Return False
        End Function

        Public Sub Navigate(Richtung As clsEnums.eNavigation)
            If Daten Is Nothing AndAlso Richtung <> clsEnums.eNavigation.LoadFirst Then Lade(_Bedingung, _Werte)
            Select Case Richtung
                Case clsEnums.eNavigation.LoadFirst
                    Lade(_Bedingung, _Werte)
                    Gehe(0)
                Case clsEnums.eNavigation.First
                    Gehe(0)
                Case clsEnums.eNavigation.Last
                    Gehe(Grid.Rows.Count - 1)
                Case clsEnums.eNavigation.Previous, clsEnums.eNavigation.Next
                    Dim Index As Integer = If(Grid.CurrentRow Is Nothing, -1, Grid.CurrentRow.Index)
                    Gehe(Index + If(Richtung = clsEnums.eNavigation.Previous, -1, 1))
            End Select
        End Sub

        ''' <summary>Adds a new record of the module (kept in the grid until stored) and selects it.</summary>
        Protected Function Neu() As DataRow
            If Daten Is Nothing OrElse Not Daten.Columns.Contains("GUID_Daten") OrElse _IsWriteProtected Then Return Nothing
            Dim Vorher As DataRow = Aktuell
            Dim R As DataRow = Daten.NewRow()
            R("GUID_Daten") = clsModulDaten.NeueGUID()
            R("ID_AddIn") = AddIns()(0)
            R("Datum") = Date.Today
            R("Flag_Wiederfund") = 0
            R("ID_Art") = 0
            If _IsPreserveOrt AndAlso Vorher IsNot Nothing Then R("GUID_Ort") = Vorher("GUID_Ort")
            Daten.Rows.Add(R)
            Gehe(CStr(R("GUID_Daten")))
            RaiseEvent BeobachtungChanged()
            Return R
        End Function

        ''' <summary>Marks the record shown for deletion (written by Store).</summary>
        Public Sub DeleteCurrent()
            If Aktuell Is Nothing OrElse _IsWriteProtected Then Return
            Aktuell.Delete()
            RaiseEvent BeobachtungChanged()
        End Sub

        ''' <summary>Drops the changes not yet stored.</summary>
        Public Sub CancelChanges()
            Daten?.RejectChanges()
            RaiseEvent BeobachtungChanged()
        End Sub

        ''' <summary>Commits the cell being edited.</summary>
        Public Sub CloseCombos()
            Grid.EndEdit()
            If Grid.DataSource IsNot Nothing Then CType(BindingContext(Grid.DataSource), CurrencyManager).EndCurrentEdit()
        End Sub

        ''' <summary>Writes new, changed and deleted records to tblDaten.</summary>
        Public Function Store(IsAsk As Boolean, Optional ByRef ErrorMsg As String = "") As Boolean
            CloseCombos()
            If Daten Is Nothing OrElse Daten.GetChanges() Is Nothing Then Return True
            If _IsWriteProtected Then
                ErrorMsg = "Die Daten sind schreibgeschützt."
                Return False
            End If
            Try
                Dim Ok = clsModulDaten.Speichern(_App, "tblDaten", "GUID_Daten", Daten, cSchreibbar)
                RaiseEvent BeobachtungChanged()
                Return Ok
            Catch ex As Exception
                ErrorMsg = ex.Message
                Return False
            End Try
        End Function

        Public Property IsWriteProtected As Boolean
            Get
                Return _IsWriteProtected
            End Get
            Set(value As Boolean)
                If _IsWriteProtected = value Then Return
                _IsWriteProtected = value
                Grid.ReadOnly = value
                RaiseEvent IsWriteProtectedChanged()
            End Set
        End Property

        ''' <summary>New records take the place of the record shown before.</summary>
        Public Property IsPreserveOrt As Boolean
            Get
                Return _IsPreserveOrt
            End Get
            Set(value As Boolean)
                If _IsPreserveOrt = value Then Return
                _IsPreserveOrt = value
                RaiseEvent IsPreserveOrtChanged()
            End Set
        End Property

        Public ReadOnly Property CanEdit As Boolean
            Get
                Return Not _IsWriteProtected AndAlso Aktuell IsNot Nothing
            End Get
        End Property

        Protected ReadOnly Property IsNew As Boolean
            Get
                Return Aktuell IsNot Nothing AndAlso Aktuell.RowState = DataRowState.Added
            End Get
        End Property

        Protected ReadOnly Property AktuellerOrt As String
            Get
                Return If(Aktuell Is Nothing, "", Convert.ToString(Aktuell("GUID_Ort")))
            End Get
        End Property

        Protected Overrides Sub AuswahlGeaendert()
            RaiseEvent BeobachtungChanged()
        End Sub

        ' The key and the kind of record are never typed over (under Mono the column's own read-only state does not hold).
        Private Sub Grid_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
            If {"GUID_Daten", "ID_AddIn"}.Contains(Grid.Columns(e.ColumnIndex).Name) Then e.Cancel = True
        End Sub
    End Class

    ''' <summary>Record modules with the input-style view switches (fish register, extensions).</summary>
    Public Class ctlModulErfassung
        Inherits ctlModulDatensaetze

        Public Event IsShowZusatzfelderChanged()
        Private _IsShowZusatzfelder As Boolean

        Public Property IsShowZusatzfelder As Boolean
            Get
                Return _IsShowZusatzfelder
            End Get
            Set(value As Boolean)
                If _IsShowZusatzfelder = value Then Return
                _IsShowZusatzfelder = value
                RaiseEvent IsShowZusatzfelderChanged()
            End Set
        End Property
        Public Property DetailModus As Integer
        Public Property IsShowAdditionalFields As Boolean
        Public Property IsShowDetails As Boolean = True
        Public Property IsShowGeographischeElemente As Boolean
        Public Property IsShowFiles As Boolean
        Public Property IsShowKorrekturElemente As Boolean
        Public Property IsShowMap As Boolean
        Public Property IsShowInfoArt As Boolean
        Public Property IsShowInfoBeobachtung As Boolean
        Public Property IsShowInfoWetter As Boolean

        ''' <summary>The records have no fields beyond tblDaten here, so there is nothing more to store.</summary>
        Public Function AdditionalFields_Store() As Boolean
            CloseCombos()
            Return True
        End Function
    End Class

End Namespace
