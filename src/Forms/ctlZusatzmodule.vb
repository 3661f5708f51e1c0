' Extensions: the records of the chosen add-in type, optionally of one survey (GUID_Group) or place.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    Public Class ctlZusatzmodule
        Inherits ctlModulErfassung

        Public Event AddInTypeChanged()

        Private _AddInType As clsEnums.eAddInType
        Private _GUID_Aufnahme As String = ""
        Private _GUID_Ort As String = ""

        Protected Overrides Function AddIns() As Integer()
            ' Replaces the base list of add-in types with a one-element array that holds the
            ' chosen type as an integer.
            Return {CInt(_AddInType)}
        End Function

        Public Property AddInType As clsEnums.eAddInType
            Get
                Return _AddInType
            End Get
            Set(value As clsEnums.eAddInType)
                ' The same type is skipped only once data is loaded, so the first assignment loads
                ' even when the value is unchanged.
                If _AddInType = value AndAlso Daten IsNot Nothing Then Return
                _AddInType = value
                ' A new type drops the survey and place filters before the reload, so no filter
                ' from the old type carries over.
                _GUID_Aufnahme = ""
                _GUID_Ort = ""
                RefreshList(True)
                RaiseEvent AddInTypeChanged()
            End Set
        End Property

        Public ReadOnly Property AddInTypeText As String
            Get
                Return clsEnums.GetEnumDescription(_AddInType)
            End Get
        End Property

        ''' <summary>Shows only the records of this survey (tblDaten.GUID_Group); "" = all.</summary>
        Public Property GUID_Aufnahme As String
            Get
                Return _GUID_Aufnahme
            End Get
            Set(value As String)
                ' Nothing becomes "", which means no survey filter. Each assignment reloads at
                ' once.
                _GUID_Aufnahme = If(value, "")
                RefreshList(True)
            End Set
        End Property

        ''' <summary>Shows only the records at this place ("" = all); reads the place of the record shown when no place is set.</summary>
        Public Property GUID_Ort As String
            Get
                ' With no place filter set, this returns the place of the record shown. The map
                ' and the roost sheet use it that way.
                Return If(_GUID_Ort <> "", _GUID_Ort, AktuellerOrt)
            End Get
            Set(value As String)
                _GUID_Ort = If(value, "")
                RefreshList(True)
            End Set
        End Property

        Public Sub RefreshList(IsForce As Boolean)
            ' The survey filter wins: with both a survey and a place set, only GUID_Group is used.
            ' With neither set, Lade("") loads all records of the type.
            If _GUID_Aufnahme <> "" Then
                Lade("GUID_Group = @p0", _GUID_Aufnahme)
            ElseIf _GUID_Ort <> "" Then
                Lade("GUID_Ort = @p0", _GUID_Ort)
            Else
                Lade("")
            End If
        End Sub

        Public Function Aufnahme_Store(Optional ByRef ErrorMsg As String = "") As Boolean
            ' ErrorMsg is ByRef and is passed straight to Store, so the caller receives Store's
            ' message.
            Return Store(False, ErrorMsg)
        End Function

        ''' <summary>Roost sheet of the place shown (GUID_Ort): its name and coordinates and the records there, written as PDF to the temp folder and opened.</summary>
        Public Sub CreateQuartierbogen()
            Dim Ort = clsModulDaten.Tabelle(_App, 1, "SELECT Ortsbezeichnung, xWGS84, yWGS84 FROM tblGeometrie WHERE GUID_Ort = @p0", GUID_Ort)
            ' An empty GUID_Ort or an unknown place finds no row and stops with a hint.
            If Ort.Rows.Count = 0 Then
                Hinweis("Quartierbogen erstellen", "Bitte zuerst ein Quartier auswählen.")
                Return
            End If
            ' The braces are stripped from the key, so "{ab}" becomes "Quartierbogen ab.pdf". The
            ' same place always maps to the same file name.
            Dim Datei = IO.Path.Combine(IO.Path.GetTempPath(), "Quartierbogen " & GUID_Ort.Trim("{"c, "}"c) & ".pdf")
            ' Latitude comes from yWGS84 (column 2) and longitude from xWGS84 (column 1), each
            ' rounded to five places. For example, 47.123456 gives "47.12346".
            Dim Kopf = {"Quartierbogen: " & Convert.ToString(Ort.Rows(0)(0)), String.Format("Breite {0:0.00000}, Länge {1:0.00000}", Ort.Rows(0)(2), Ort.Rows(0)(1))}
            ' Each record becomes a one-element line array, sorted by date. The header array comes
            ' first through the Concat in the next statement.
            Dim Funde = clsModulDaten.Tabelle(_App, 0, "SELECT Datum, ID_Art, Anzahl, Bemerkung FROM tblDaten WHERE GUID_Ort = @p0 ORDER BY Datum", GUID_Ort).Rows.Cast(Of DataRow).
                Select(Function(r) {String.Format("{0:dd.MM.yyyy}   Art {1}   Anzahl {2}   {3}", r(0), r(1), r(2), r(3))})
            UserControls.clsPdfText.Schreibe(Datei, "Quartierbogen", {Kopf}.Concat(Funde), 1)
            UserControls.clsPdfText.Zeige(_App, Me, Datei)
        End Sub

        Public Sub SetDruckbereich()
            NichtVerfuegbar("Druckbereich festlegen")
        End Sub

        Public Sub ShowBiberrevierkarte()
            Biberrevierkarte(_App, Me, GUID_Ort)
        End Sub

        ''' <summary>Map of the beaver territory GUID_Ort: its geometry and the find points of the records there.</summary>
        Public Shared Sub Biberrevierkarte(App As clsApplication, Owner As IWin32Window, GUID_Ort As String)
            ' The method is Shared so it can be called without a control. An empty key skips the
            ' geometry lookup.
            Dim Revier = If(String.IsNullOrEmpty(GUID_Ort), Nothing, App.NetObjects.Functions.GetGeometryFromGUID_Ort(App.Database, GUID_Ort))
            If Revier Is Nothing Then
                App.ShowTaskDialog(Owner, "Biberrevierkarte", "Bitte zuerst ein Biberrevier mit Geometrie auswählen.", Microsoft.Samples.TaskDialogIcon.Information)
                Return
            End If
            ' Using disposes the map once its modal dialog closes.
            Using Karte As New clsMap With {.Application = App}
                Karte.AddGeometrie(Revier, 0, True, False)
                ' Records at 0/0 count as having no coordinates and are left out.
                For Each R As DataRow In clsModulDaten.Tabelle(App, 0, "SELECT xWGS84, yWGS84 FROM tblDaten WHERE GUID_Ort = @p0 AND (xWGS84 <> 0 OR yWGS84 <> 0)", GUID_Ort).Rows
                    ' The point is built as (x, y), that is longitude first, matching the header
                    ' of the roost sheet.
                    Karte.AddGeometrie(New NetTopologySuite.Geometries.Point(Convert.ToDouble(R(0)), Convert.ToDouble(R(1))), 0, False, False)
                Next
                Karte.ShowDialog(Owner)
            End Using
        End Sub

        Public Sub RefreshDesign()
            Grid.Refresh()
        End Sub

        Public Sub RefreshEnabled()
            ' The grid follows the write protection: read-only while IsWriteProtected is true.
            Grid.ReadOnly = IsWriteProtected
        End Sub
    End Class

End Namespace
