Imports Xunit

''' <summary>Helpers shared by the test classes: serving the program's dialogs, its messages, PDF contents.</summary>
Public Module Dialoge

    ''' <summary>Runs a call of the program while its modal dialogs are served, in order, by the given handlers.</summary>
    Public Sub MitDialogen(Aufruf As Action, ParamArray Bedienungen As Action(Of Form)())
        Dim Offen As New Queue(Of Action(Of Form))(Bedienungen)
        ' forms already open before the call are not its dialogs
        Dim Bedient As New HashSet(Of Form)(System.Windows.Forms.Application.OpenForms.Cast(Of Form))
        Dim Fehler As New List(Of String)
        ' a dialog still being built under Mono (its fields not there yet) gets its handler again for a few ticks
        Dim Erstmals As New Dictionary(Of Form, Date)
        Dim Wartend As Action(Of Form) = Nothing, WartendFuer As Form = Nothing
        Using Uhr As New Timer With {.Interval = 150}
            AddHandler Uhr.Tick,
                Sub()
                    Dim Dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not Bedient.Contains(f))
                    If Dialog Is Nothing Then Return
                    Bedient.Add(Dialog)
                    Dim Bedienung As Action(Of Form) = If(Dialog Is WartendFuer, Wartend, Nothing)
                    WartendFuer = Nothing
                    If Bedienung Is Nothing AndAlso Offen.Count > 0 Then Bedienung = Offen.Dequeue() : Erstmals(Dialog) = Date.Now
                    Try
                        If Bedienung Is Nothing Then Throw New InvalidOperationException("Unerwarteter Dialog: " & Dialog.Text)
                        Bedienung(Dialog)
                    Catch ex As Exception
                        If Bedienung IsNot Nothing AndAlso Dialog.Visible AndAlso Date.Now < Erstmals(Dialog).AddSeconds(3) Then
                            Bedient.Remove(Dialog) : Wartend = Bedienung : WartendFuer = Dialog
                            Return
                        End If
                        ' a dialog that can't be served is cancelled, so the test never waits on it
                        Fehler.Add(ex.Message)
                        Dialog.DialogResult = DialogResult.Cancel
                    End Try
                End Sub
            Uhr.Start()
            Aufruf()
            Uhr.Stop()
        End Using
        Assert.Empty(Fehler)
        Assert.Empty(Offen)
    End Sub

    Public Function Alle(Of T As Control)(c As Control) As IEnumerable(Of T)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) If(TypeOf k Is T, {DirectCast(k, T)}, {}).Concat(Alle(Of T)(k)))
    End Function

    ''' <summary>Runs Aufruf; each modal dialog that opens is served by Bedienung (if given) and then closed. Returns how many opened.</summary>
    Public Function MitDialog(Aufruf As Action, Optional Bedienung As Action(Of Form) = Nothing) As Integer
        ' forms already open before the call are not its dialogs
        Dim Vorher = System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
        Dim Bedient As New HashSet(Of Form)(Vorher)
        Using Uhr As New Timer With {.Interval = 150}
            AddHandler Uhr.Tick,
                Sub()
                    Dim Dialog As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not Bedient.Contains(f))
                    If Dialog Is Nothing Then Return
                    Bedient.Add(Dialog)
                    Try
                        Bedienung?.Invoke(Dialog)
                    Finally
                        Dialog.DialogResult = DialogResult.Cancel
                    End Try
                End Sub
            Uhr.Start()
            Aufruf()
            Uhr.Stop()
        End Using
        Return Bedient.Count - Vorher.Count
    End Function

    ''' <summary>The program's messages of the action (they go to the console in unattended runs).</summary>
    Public Function Meldungen(Aufruf As Action) As String
        Dim Vorher = Console.Out
        Dim Mitschrift As New IO.StringWriter
        Console.SetOut(Mitschrift)
        Try
            Aufruf()
        Finally
            Console.SetOut(Vorher)
        End Try
        Return Mitschrift.ToString
    End Function

    ''' <summary>Clicks the dialog's button with this text.</summary>
    Public Sub Knopf(f As Form, Text As String)
        Alle(Of Button)(f).First(Function(b) b.Text.Replace("&", "") = Text).PerformClick()
    End Sub

    ''' <summary>A file dialog (Mono's own form): the file name typed in and confirmed.</summary>
    Public Function Dateidialog(Name As String) As Action(Of Form)
        Return Sub(f)
                   Alle(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Name
                   DirectCast(f.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    Public Function NeueGUID() As String
        Return "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
    End Function

    ''' <summary>Page count and the drawn boxes (one per label, card or block of text) of a PDF file.</summary>
    Public Function PdfKaesten(Datei As String) As Tuple(Of Integer, Integer)
        Dim Doc = PdfSharp.Pdf.IO.PdfReader.Open(Datei, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
        Dim Text = String.Concat(Doc.Pages.Cast(Of PdfSharp.Pdf.PdfPage).Select(Function(s) System.Text.Encoding.ASCII.GetString(s.Contents.CreateSingleContent().Stream.UnfilteredValue)))
        Return Tuple.Create(Doc.PageCount, Text.Split({" re" & vbLf}, StringSplitOptions.None).Length - 1)
    End Function

End Module
