' Stand-in for the maker's general library: NORNERIO.Standard.Controls.DevEx.clsTaskDialog (message dialog with MessageBox-style arguments).
Imports NORNERIO.Standard.Controls.Dialogs

Namespace NORNERIO.Standard.Controls.DevEx

    Public Class clsTaskDialog

        ''' <summary>
        ''' Shows heading and text with icon and buttons and returns the button pressed. In an unattended run
        ''' (clsGlobalFunctions.IstUnbeaufsichtigt) it returns the default button without showing.
        ''' </summary>
        Public Shared Function ZeigeMeldung(Owner As IWin32Window, Ueberschrift As String, Text As String, Titel As String,
                                            Optional Buttons As MessageBoxButtons = MessageBoxButtons.OK,
                                            Optional Icon As MessageBoxIcon = MessageBoxIcon.None,
                                            Optional DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
            Dim liste As New List(Of Tuple(Of String, DialogResult))
            Select Case Buttons
                Case MessageBoxButtons.OKCancel
                    liste.Add(Tuple.Create("OK", DialogResult.OK)) : liste.Add(Tuple.Create("Abbrechen", DialogResult.Cancel))
                Case MessageBoxButtons.YesNo
                    liste.Add(Tuple.Create("Ja", DialogResult.Yes)) : liste.Add(Tuple.Create("Nein", DialogResult.No))
                Case MessageBoxButtons.YesNoCancel
                    liste.Add(Tuple.Create("Ja", DialogResult.Yes)) : liste.Add(Tuple.Create("Nein", DialogResult.No)) : liste.Add(Tuple.Create("Abbrechen", DialogResult.Cancel))
                Case MessageBoxButtons.RetryCancel
                    liste.Add(Tuple.Create("Wiederholen", DialogResult.Retry)) : liste.Add(Tuple.Create("Abbrechen", DialogResult.Cancel))
                Case MessageBoxButtons.AbortRetryIgnore
                    liste.Add(Tuple.Create("Abbrechen", DialogResult.Abort)) : liste.Add(Tuple.Create("Wiederholen", DialogResult.Retry)) : liste.Add(Tuple.Create("Ignorieren", DialogResult.Ignore))
                Case Else
                    liste.Add(Tuple.Create("OK", DialogResult.OK))
            End Select
            Dim idx As Integer = Math.Min(liste.Count - 1, If(DefaultButton = MessageBoxDefaultButton.Button3, 2, If(DefaultButton = MessageBoxDefaultButton.Button2, 1, 0)))
            Dim standard As DialogResult = liste(idx).Item2
            If Components.clsGlobalFunctions.IstUnbeaufsichtigt Then
                Trace.WriteLine("Meldung (unbeaufsichtigt, Antwort " & standard.ToString & "): " & Ueberschrift & " " & Text)
                Return standard
            End If
            Using f As New frmMeldung(If(Titel, ""), Ueberschrift, Text, frmMeldung.IconFor(Icon), "", "", 0)
                For i As Integer = 0 To liste.Count - 1
                    Dim r As DialogResult = liste(i).Item2
                    f.AddButton(liste(i).Item1, CInt(r), i = idx,
                                r = DialogResult.Cancel OrElse (liste.Count = 1) OrElse (Buttons = MessageBoxButtons.YesNo AndAlso r = DialogResult.No))
                Next
                Return CType(f.Zeigen(Owner, CInt(standard)), DialogResult)
            End Using
        End Function

    End Class

End Namespace
