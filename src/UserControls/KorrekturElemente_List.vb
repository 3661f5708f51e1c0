' Correction list: lists tblKorrekturElemente, optionally filtered by status.
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.UserControls.DevEx

    ''' <summary>
    ''' Lists correction entries that point at observations or places. Its menus split the selection
    ''' by entity before raising the search events.
    ''' </summary>
    Public Class KorrekturElemente_List
        Inherits ctlModulListe

        Public Event Grid_Refreshed()
        Public Event SelectionChanged()
        Public Event SearchBeobachtungen(GUIDs_Daten As List(Of String))
        Public Event SearchOrte(GUIDs_Ort As List(Of String))

        ' ID_Entity of tblKorrekturElemente: what GUID_Parent points to.
        Private Const cEntityDaten As Integer = 1
        Private Const cEntityOrt As Integer = 2
        ''' <summary>
        ''' -1 shows every status.
        ''' </summary>
        Private _Filter_ID_Status As Integer = -1

        Public Sub New()
            ' the keys are not shown; the kind of object and the status read as their names
            NamenSpalte.Spalten(Grid, "GUID_KorrekturElement, GUID_Parent, ID_Entity, ID_Status, Datum, Bemerkung", "GUID_KorrekturElement", "GUID_Parent")
            NamenSpalte.Setze(Grid, "ID_Entity", "Objekt", New Dictionary(Of String, String) From {{CStr(cEntityDaten), "Beobachtung"}, {CStr(cEntityOrt), "Ort"}})
            NamenSpalte.Setze(Grid, "ID_Status", "Status", New Dictionary(Of String, String) From {{"0", "Offen"}, {"1", "Bearbeitet"}, {"2", "Abgeschlossen"}})
            ' Only rows with ID_Entity 1 give their GUID_Parent here, so a mixed selection sends
            ' only its observations. The place menu does the same with 2.
            Menue("Beobachtungen anzeigen", Sub() RaiseEvent SearchBeobachtungen(Auswahl("GUID_Parent", Function(r) CInt(r("ID_Entity")) = cEntityDaten)))
            Menue("Orte anzeigen", Sub() RaiseEvent SearchOrte(Auswahl("GUID_Parent", Function(r) CInt(r("ID_Entity")) = cEntityOrt)))
        End Sub

        ''' <summary>Status shown (eKorrekturElementStatus value); -1 = all.</summary>
        Public Property Filter_ID_Status As Integer
            Get
                Return _Filter_ID_Status
            End Get
            Set(value As Integer)
                ' Setting the same status again does not reload.
                If _Filter_ID_Status = value Then Return
                _Filter_ID_Status = value
                FillGrid(True)
            End Set
        End Property

        Public Sub FillGrid(IsForce As Boolean)
            ' A negative @p0 switches the status test off. 0 shows only open entries.
            Zeige(clsModulDaten.Tabelle(_App, 0, "SELECT GUID_KorrekturElement, GUID_Parent, ID_Entity, ID_Status, Datum, Bemerkung " &
                                        "FROM tblKorrekturElemente WHERE (@p0 < 0 OR ID_Status = @p0) ORDER BY Datum DESC", _Filter_ID_Status))
            RaiseEvent Grid_Refreshed()
        End Sub

        Protected Overrides Sub AuswahlGeaendert()
            ' This list reports selection changes as SelectionChanged instead of updating a status
            ' bar.
            RaiseEvent SelectionChanged()
        End Sub
    End Class

End Namespace
