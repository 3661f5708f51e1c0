' Base of BatBase and BirdBase: ringing (Flag_Wiederfund = 0) and recapture (1) records in tblDaten,
' found by ring number.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms

    Public Class ctlModulRinge
        Inherits ctlModulDatensaetze

        Public Event RingnummerChanged()
        Public Event SelectionChanged()
        Public Event IsShowDetailsChanged()

        Private _Ringnummer As String = ""
        Private _IsShowDetails As Boolean = True

        Public Property Detailbereich_IsShowDetails As Boolean = True
        Public Property Detailbereich_IsShowErrors As Boolean
        Public Property Detailbereich_IsShowMap As Boolean

        ''' <summary>Ring number shown; setting it loads the records of that ring in any upper/lower case ("" = all records).
        ''' An unknown ring number leaves the records shown before.</summary>
        Public Property Ringnummer As String
            Get
                Return _Ringnummer
            End Get
            Set(value As String)
                value = If(value, "").Trim
                If value = "" Then
                    Lade("")
                Else
                    Lade("UPPER(Ringnummer) = UPPER(@p0)", value)
                    If Not Zeilen.Any() Then
                        RefreshForm(False)
                        Return
                    End If
                    value = Convert.ToString(Zeilen.First()("Ringnummer")) ' in any spelling, the stored one is shown
                End If
                _Ringnummer = value
                RaiseEvent RingnummerChanged()
            End Set
        End Property

        ''' <summary>Reloads the records of the current ring number.</summary>
        Public Sub RefreshForm(IsForce As Boolean)
            If _Ringnummer = "" Then Lade("") Else Lade("UPPER(Ringnummer) = UPPER(@p0)", _Ringnummer)
        End Sub

        Public Property IsShowDetails As Boolean
            Get
                Return _IsShowDetails
            End Get
            Set(value As Boolean)
                If _IsShowDetails = value Then Return
                _IsShowDetails = value
                RaiseEvent IsShowDetailsChanged()
            End Set
        End Property

        Public ReadOnly Property HasBeringung As Boolean
            Get
                Return Zeilen.Any(Function(r) Not IstWiederfund(r))
            End Get
        End Property

        Public ReadOnly Property HasWiederfunde As Boolean
            Get
                Return Zeilen.Any(Function(r) IstWiederfund(r))
            End Get
        End Property

        ''' <summary>Records without ring number or species.</summary>
        Public ReadOnly Property CountErrors As Integer
            Get
                Return Zeilen.Count(Function(r) Convert.ToString(r("Ringnummer")).Trim = "" OrElse r.IsNull("ID_Art") OrElse Convert.ToInt32(r("ID_Art")) = 0)
            End Get
        End Property

        ''' <summary>The error count is computed from the loaded records.</summary>
        Protected ReadOnly Property IstGeprueft As Boolean
            Get
                Return Daten IsNot Nothing
            End Get
        End Property

        Protected Shared Function IstWiederfund(R As DataRow) As Boolean
            Return Not R.IsNull("Flag_Wiederfund") AndAlso Convert.ToInt32(R("Flag_Wiederfund")) <> 0
        End Function

        ''' <summary>New ringing (IsWiederfund False) or recapture record; with IsLeer False the species and place of the
        ''' record shown are taken over. A recapture keeps the ring number shown.</summary>
        Protected Function NeuerFund(IsWiederfund As Boolean, IsLeer As Boolean, Ring As String, ID_Art As Integer, Anzahl As Integer) As DataRow
            Dim Vorher As DataRow = Aktuell
            Dim R As DataRow = Neu()
            If R Is Nothing Then Return Nothing
            R("Flag_Wiederfund") = If(IsWiederfund, 1, 0)
            If IsWiederfund Then R("Ringnummer") = If(Ring, "")
            If Not IsLeer AndAlso Vorher IsNot Nothing Then
                R("ID_Art") = Vorher("ID_Art")
                R("GUID_Ort") = Vorher("GUID_Ort")
            End If
            If ID_Art > 0 Then R("ID_Art") = ID_Art
            If Anzahl > 0 Then R("Anzahl") = Anzahl
            Return R
        End Function

        ''' <summary>Read-only text window (place lists, life history, summaries).</summary>
        Protected Sub ZeigeText(Titel As String, Text As String)
            Using F As New Form With {.Text = Titel, .Width = 560, .Height = 420, .StartPosition = FormStartPosition.CenterParent}
                F.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill,
                                                 .Font = New Font(FontFamily.GenericMonospace, 9), .Text = Text})
                F.ShowDialog(Me)
            End Using
        End Sub

        ''' <summary>One line per record: date, kind, ring, place with coordinates, and the distance to the record before (km).</summary>
        Protected Function Verlauf(Datensaetze As IEnumerable(Of DataRow)) As String
            Dim Sb As New System.Text.StringBuilder
            Dim Vorher As Tuple(Of Double, Double) = Nothing
            For Each R In Datensaetze.OrderBy(Function(x) If(x.IsNull("Datum"), Date.MinValue, CDate(x("Datum"))))
                Dim Ort = clsModulDaten.Tabelle(_App, 1, "SELECT Ortsbezeichnung, xWGS84, yWGS84 FROM tblGeometrie WHERE GUID_Ort = @p0", Convert.ToString(R("GUID_Ort")))
                Sb.Append(If(R.IsNull("Datum"), "----------", CDate(R("Datum")).ToString("dd.MM.yyyy"))).Append("  ").
                   Append(If(IstWiederfund(R), "Wiederfund ", "Beringung  ")).Append(Convert.ToString(R("Ringnummer"))).Append("  ")
                If Ort.Rows.Count = 0 Then
                    Sb.AppendLine("(ohne Ort)")
                    Continue For
                End If
                Dim X = Convert.ToDouble(Ort.Rows(0)("xWGS84")), Y = Convert.ToDouble(Ort.Rows(0)("yWGS84"))
                Sb.Append(Convert.ToString(Ort.Rows(0)("Ortsbezeichnung"))).Append(String.Format(" ({0:0.00000}, {1:0.00000})", Y, X))
                If Vorher IsNot Nothing Then Sb.Append(String.Format("  {0:0.0} km", Entfernung(Vorher.Item1, Vorher.Item2, X, Y)))
                Sb.AppendLine()
                Vorher = Tuple.Create(X, Y)
            Next
            Return Sb.ToString()
        End Function

        ' Great-circle distance in km between two WGS 84 points (x = longitude, y = latitude).
        Private Shared Function Entfernung(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double
            Dim Rad = Math.PI / 180
            Dim A = Math.Sin((Y2 - Y1) * Rad / 2) ^ 2 + Math.Cos(Y1 * Rad) * Math.Cos(Y2 * Rad) * Math.Sin((X2 - X1) * Rad / 2) ^ 2
            Return 6371 * 2 * Math.Asin(Math.Min(1, Math.Sqrt(A)))
        End Function

        ''' <summary>Place of the ringing of the ring shown.</summary>
        Public Sub ShowBeringungsortInMap()
            ZeigeText("Beringungsort", Verlauf(Zeilen.Where(Function(r) Not IstWiederfund(r))))
        End Sub

        ''' <summary>All places of the ring shown in date order with the distances flown.</summary>
        Public Sub ShowFlugstrecke()
            ZeigeText("Flugstrecke " & Ringnummer, Verlauf(Zeilen))
        End Sub

        ''' <summary>Records of the ring shown in date order.</summary>
        Public Sub ShowLebensgeschichte()
            ZeigeText("Lebensgeschichte " & Ringnummer, Verlauf(Zeilen))
        End Sub

        ''' <summary>Lists the records without ring number or species.</summary>
        Public Sub ShowDatenpflege()
            Dim Fehler = Zeilen.Where(Function(r) Convert.ToString(r("Ringnummer")).Trim = "" OrElse r.IsNull("ID_Art") OrElse Convert.ToInt32(r("ID_Art")) = 0).ToList()
            ZeigeText("Datenpflege: " & Fehler.Count & " Datensätze ohne Ringnummer oder Art", Verlauf(Fehler))
        End Sub

        ''' <summary>Deletes the record shown after asking.</summary>
        Public Sub Beringung_Delete()
            If Aktuell Is Nothing OrElse _App.ShowTaskDialog(Me, "Löschen", "Soll der Datensatz gelöscht werden?", Microsoft.Samples.TaskDialogIcon.Information, "", Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No) <> NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons.Yes Then Return
            DeleteCurrent()
            Store(False)
        End Sub

        ''' <summary>Starts editing the record shown.</summary>
        Protected Sub Bearbeiten()
            If Grid.CurrentCell IsNot Nothing AndAlso Not IsWriteProtected Then Grid.BeginEdit(True)
        End Sub

        Protected Overrides Sub AuswahlGeaendert()
            MyBase.AuswahlGeaendert()
            RaiseEvent SelectionChanged()
        End Sub
    End Class

End Namespace
