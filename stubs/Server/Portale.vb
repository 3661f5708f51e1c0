' Stand-in for the online observation portals (naturgucker, ornitho, Artenfinder, WerBeo, MultiBaseCS Cloud, ...):
' each portal holds the observations uploaded to it, kept in memory while the server runs.
'   POST /portal/<name>  body: CSV (";", first line = column names) -> its rows are added; answers the number added
'   GET  /portal/<name>  -> all rows the portal holds as one CSV file (the columns of every upload)
Imports System.IO
Imports System.Net
Imports System.Text

Namespace Global.StandInServer

    Public Module Portale

        Private ReadOnly Bestand As New Dictionary(Of String, List(Of Dictionary(Of String, String)))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Serves /portal/&lt;name&gt;; sets Status and returns the answer.</summary>
        Public Function Bediene(Anfrage As HttpListenerRequest, Pfad As String, ByRef Status As Integer) As Byte()
            Dim Name As String = Pfad.Substring("/portal/".Length)
            If Name = "" OrElse Name.Contains("/") Then Status = 404 : Return Nothing
            If Not Bestand.ContainsKey(Name) Then Bestand(Name) = New List(Of Dictionary(Of String, String))
            Dim Zeilen = Bestand(Name)
            Select Case Anfrage.HttpMethod
                Case "POST"
                    Dim Text As String
                    Using r As New StreamReader(Anfrage.InputStream, Encoding.UTF8)
                        Text = r.ReadToEnd()
                    End Using
                    Dim Datensaetze = LeseCsv(Text)
                    If Datensaetze.Count = 0 Then Status = 400 : Return Encoding.UTF8.GetBytes("400 Keine Spaltenzeile")
                    Dim Kopf = Datensaetze(0)
                    For i = 1 To Datensaetze.Count - 1
                        Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        For c = 0 To Math.Min(Kopf.Count, Datensaetze(i).Count) - 1
                            d(Kopf(c)) = Datensaetze(i)(c)
                        Next
                        Zeilen.Add(d)
                    Next
                    Return Encoding.UTF8.GetBytes(CStr(Datensaetze.Count - 1))
                Case "GET"
                    Dim Spalten = Zeilen.SelectMany(Function(z) z.Keys).Distinct(StringComparer.OrdinalIgnoreCase).ToList
                    Dim sb As New StringBuilder
                    sb.Append(String.Join(";", Spalten.Select(AddressOf Feld))).Append(vbLf)
                    For Each z In Zeilen
                        sb.Append(String.Join(";", Spalten.Select(Function(s) Feld(If(z.ContainsKey(s), z(s), ""))))).Append(vbLf)
                    Next
                    Return Encoding.UTF8.GetBytes(sb.ToString)
                Case Else
                    Status = 405 : Return Nothing
            End Select
        End Function

        Private Function Feld(s As String) As String
            Return If(s.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & s.Replace("""", """""") & """", s)
        End Function

        ''' <summary>Records of a CSV text (";"); quoted values may hold separators, quotes and line breaks.</summary>
        Private Function LeseCsv(Text As String) As List(Of List(Of String))
            Dim Ergebnis As New List(Of List(Of String))
            Dim Satz As New List(Of String), Wert As New StringBuilder
            Dim InAnf As Boolean = False, Leer As Boolean = True
            Dim i As Integer = 0
            If Text.Length > 0 AndAlso Text(0) = ChrW(&HFEFF) Then i = 1
            While i < Text.Length
                Dim ch = Text(i)
                If InAnf Then
                    If ch = """"c AndAlso i + 1 < Text.Length AndAlso Text(i + 1) = """"c Then
                        Wert.Append(""""c) : i += 1
                    ElseIf ch = """"c Then
                        InAnf = False
                    Else
                        Wert.Append(ch)
                    End If
                ElseIf ch = """"c Then
                    InAnf = True : Leer = False
                ElseIf ch = ";"c Then
                    Satz.Add(Wert.ToString) : Wert.Clear() : Leer = False
                ElseIf ch = ControlChars.Lf OrElse ch = ControlChars.Cr Then
                    If ch = ControlChars.Cr AndAlso i + 1 < Text.Length AndAlso Text(i + 1) = ControlChars.Lf Then i += 1
                    If Not Leer OrElse Wert.Length > 0 Then Satz.Add(Wert.ToString) : Ergebnis.Add(Satz)
                    Satz = New List(Of String) : Wert.Clear() : Leer = True
                Else
                    Wert.Append(ch) : Leer = False
                End If
                i += 1
            End While
            If Not Leer OrElse Wert.Length > 0 Then Satz.Add(Wert.ToString) : Ergebnis.Add(Satz)
            Return Ergebnis
        End Function

    End Module

End Namespace
