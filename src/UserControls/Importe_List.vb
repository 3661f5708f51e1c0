' Import module: lists tblImporte, filtered by import type and year.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.UserControls.DevEx

    ''' <summary>
    ''' Lists tblImporte by type, year and an extra condition, adding a readable type column. The
    ''' menu entries raise the selected GUID_Import values as events.
    ''' </summary>
    Public Class Importe_List
        Inherits ctlModulListe

        Public Event SearchBeobachtungen(GUIDs_Import As List(Of String))
        Public Event SearchBeobachtungenWithKorrekturElemente(GUIDs_Import As List(Of String))
        Public Event SearchBeobachtungenWithKorrekturInformationen(GUIDs_Import As List(Of String))
        Public Event SearchBeobachtungenRingnummern(GUIDs_Import As List(Of String))
        Public Event SearchFiles(GUIDs_Import As List(Of String))
        Public Event SearchFilesExtended(GUIDs_Import As List(Of String))
        Public Event RefreshStatusBar()

        ''' <summary>Most rows shown (0 = all).</summary>
        Public Property MaxItems As Integer
        ''' <summary>Additional SQL condition on tblImporte ("" = none).</summary>
        Public Property WhereClause As String = ""
        ''' <summary>Import type (eImportTypes value); 0 = all types.</summary>
        Public Property List_Filter_ID_Importtyp As Integer
        ''' <summary>Year of the import date; 0 = all years.</summary>
        Public Property List_Filter_Jahr As Integer

        Public Sub New()
            Menue("Beobachtungen anzeigen", Sub() RaiseEvent SearchBeobachtungen(Auswahl("GUID_Import")))
            Menue("Beobachtungen mit Korrekturelementen", Sub() RaiseEvent SearchBeobachtungenWithKorrekturElemente(Auswahl("GUID_Import")))
            Menue("Beobachtungen mit Korrekturinformationen", Sub() RaiseEvent SearchBeobachtungenWithKorrekturInformationen(Auswahl("GUID_Import")))
            Menue("Beobachtungen nach Ringnummern", Sub() RaiseEvent SearchBeobachtungenRingnummern(Auswahl("GUID_Import")))
            Menue("Dateien anzeigen", Sub() RaiseEvent SearchFiles(Auswahl("GUID_Import")))
            Menue("Dateien anzeigen (erweitert)", Sub() RaiseEvent SearchFilesExtended(Auswahl("GUID_Import")))
        End Sub

        Public Sub RefreshData(IsForce As Boolean)
            ' @p0 appears twice and is bound to the one type value. 0 makes the first test true,
            ' so every type is listed.
            Dim Sql As String = "SELECT GUID_Import, ID_Importtyp, DateImport, FileName FROM tblImporte WHERE (@p0 = 0 OR ID_Importtyp = @p0)"
            Dim Werte As New List(Of Object) From {List_Filter_ID_Importtyp}
            If List_Filter_Jahr > 0 Then
                ' A half-open year range. For 2021 it is >= 1 Jan 2021 and < 1 Jan 2022, so times
                ' on 31 December are still included.
                Sql &= " AND DateImport >= @p1 AND DateImport < @p2"
                Werte.Add(New Date(List_Filter_Jahr, 1, 1))
                Werte.Add(New Date(List_Filter_Jahr + 1, 1, 1))
            End If
            ' The parentheses keep an OR inside WhereClause from escaping the AND chain.
            If If(WhereClause, "").Trim <> "" Then Sql &= " AND (" & WhereClause & ")"
            ' MaxItems 0 lists all rows.
            Dim Dt = clsModulDaten.Tabelle(_App, MaxItems, Sql & " ORDER BY DateImport DESC", Werte.ToArray())
            If Dt.Columns.Contains("ID_Importtyp") Then
                ' The text column is put at position 2, straight after ID_Importtyp.
                Dt.Columns.Add("Importtyp").SetOrdinal(2)
                For Each R As DataRow In Dt.Rows
                    ' Each id is cast to eImportTypes, and the enum description becomes the shown
                    ' text.
                    R("Importtyp") = clsEnums.GetEnumDescription(CType(Convert.ToInt32(R("ID_Importtyp")), clsEnums.eImportTypes))
                Next
                ' AcceptChanges keeps the filled-in texts from counting as edits of the rows.
                Dt.AcceptChanges()
            End If
            Zeige(Dt)
            RaiseEvent RefreshStatusBar()
        End Sub

        Protected Overrides Sub AuswahlGeaendert()
            RaiseEvent RefreshStatusBar()
        End Sub
    End Class

End Namespace
