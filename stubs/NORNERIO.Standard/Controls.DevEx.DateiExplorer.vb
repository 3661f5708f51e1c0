' Stand-in for the maker's general library: NORNERIO.Standard.Controls.DevEx.DateiExplorer (a folder browser control).
Imports System.IO

Namespace NORNERIO.Standard.Controls.DevEx

    ''' <summary>
    ''' Shows the folders and files of one folder (folders first). Double-click opens a folder (or the file with
    ''' its program); back/forward/up move through the history. NavigationGeaendert is raised after every change of folder.
    ''' </summary>
    Public Class DateiExplorer
        Inherits ctlBase

        Public Enum eDateiAnsicht
            ctlSymbolAnsicht = 0
            ctlListenAnsicht = 1
            ctlDetailsAnsicht = 2
            ctlVorschauAnsicht = 3
        End Enum

        Public Event NavigationGeaendert(sender As Object, e As EventArgs)

        Private ReadOnly _Liste As New ListView With {.Dock = DockStyle.Fill, .FullRowSelect = True, .MultiSelect = True, .Name = "lvDateien"}
        Private ReadOnly _Pfad As New TextBox With {.Dock = DockStyle.Top, .ReadOnly = True, .Name = "txtPfad"}
        Private ReadOnly _Zurueck As New Stack(Of String)
        Private ReadOnly _Vor As New Stack(Of String)
        Private _Ordner As String = ""
        Private _Ansicht As eDateiAnsicht = eDateiAnsicht.ctlDetailsAnsicht

        Public Sub New()
            _Liste.Columns.Add("Name", 260)
            _Liste.Columns.Add("Geändert am", 130)
            _Liste.Columns.Add("Typ", 110)
            _Liste.Columns.Add("Größe", 90, HorizontalAlignment.Right)
            _Liste.View = View.Details
            Controls.Add(_Liste)
            Controls.Add(_Pfad)
            AddHandler _Liste.ItemActivate, AddressOf Liste_ItemActivate
        End Sub

        ''' <summary>The folder shown.</summary>
        Public ReadOnly Property Ordner As String
            Get
                Return _Ordner
            End Get
        End Property

        Public Property Ansicht As eDateiAnsicht
            Get
                Return _Ansicht
            End Get
            Set(value As eDateiAnsicht)
                _Ansicht = value
                Select Case value
                    Case eDateiAnsicht.ctlSymbolAnsicht : _Liste.View = View.LargeIcon
                    Case eDateiAnsicht.ctlListenAnsicht : _Liste.View = View.List
                    Case eDateiAnsicht.ctlVorschauAnsicht : _Liste.View = View.Tile
                    Case Else : _Liste.View = View.Details
                End Select
            End Set
        End Property

        Public ReadOnly Property KannZurueck As Boolean
            Get
                Return _Zurueck.Count > 0
            End Get
        End Property

        Public ReadOnly Property KannVor As Boolean
            Get
                Return _Vor.Count > 0
            End Get
        End Property

        Public ReadOnly Property KannHoch As Boolean
            Get
                Return _Ordner <> "" AndAlso Directory.GetParent(_Ordner) IsNot Nothing
            End Get
        End Property

        ''' <summary>Shows the folder (the previous one goes to the back history).</summary>
        Public Sub Navigiere(Pfad As String)
            If String.IsNullOrEmpty(Pfad) OrElse Not Directory.Exists(Pfad) Then Exit Sub
            If _Ordner <> "" AndAlso Not String.Equals(_Ordner, Pfad, StringComparison.Ordinal) Then _Zurueck.Push(_Ordner)
            _Vor.Clear()
            Zeige(Pfad)
        End Sub

        Public Sub Zurueck()
            If _Zurueck.Count = 0 Then Exit Sub
            _Vor.Push(_Ordner)
            Zeige(_Zurueck.Pop)
        End Sub

        Public Sub Vor()
            If _Vor.Count = 0 Then Exit Sub
            _Zurueck.Push(_Ordner)
            Zeige(_Vor.Pop)
        End Sub

        Public Sub Hoch()
            If Not KannHoch Then Exit Sub
            Navigiere(Directory.GetParent(_Ordner).FullName)
        End Sub

        ''' <summary>Reads the folder again.</summary>
        Public Sub Aktualisieren()
            If _Ordner <> "" Then Zeige(_Ordner)
        End Sub

        Private Sub Zeige(Pfad As String)
            _Ordner = Pfad
            _Pfad.Text = Pfad
            _Liste.BeginUpdate()
            _Liste.Items.Clear()
            Try
                For Each d As String In Directory.GetDirectories(Pfad).OrderBy(Function(x) x, StringComparer.CurrentCultureIgnoreCase)
                    Dim di As New DirectoryInfo(d)
                    If (di.Attributes And FileAttributes.Hidden) <> 0 Then Continue For
                    Dim it As New ListViewItem(New String() {di.Name, di.LastWriteTime.ToString("g"), "Dateiordner", ""}) With {.Tag = d}
                    _Liste.Items.Add(it)
                Next
                For Each f As String In Directory.GetFiles(Pfad).OrderBy(Function(x) x, StringComparer.CurrentCultureIgnoreCase)
                    Dim fi As New FileInfo(f)
                    If (fi.Attributes And FileAttributes.Hidden) <> 0 Then Continue For
                    Dim it As New ListViewItem(New String() {fi.Name, fi.LastWriteTime.ToString("g"), fi.Extension.TrimStart("."c).ToUpperInvariant & "-Datei",
                                                             Math.Ceiling(fi.Length / 1024.0).ToString("#,##0") & " KB"}) With {.Tag = f}
                    _Liste.Items.Add(it)
                Next
            Catch ex As UnauthorizedAccessException
            Catch ex As IOException
            End Try
            _Liste.EndUpdate()
            RaiseEvent NavigationGeaendert(Me, EventArgs.Empty)
        End Sub

        Private Sub Liste_ItemActivate(sender As Object, e As EventArgs)
            If _Liste.SelectedItems.Count = 0 Then Exit Sub
            Dim p As String = CStr(_Liste.SelectedItems(0).Tag)
            If Directory.Exists(p) Then
                Navigiere(p)
            ElseIf File.Exists(p) Then
                Try
                    Process.Start(New ProcessStartInfo(p) With {.UseShellExecute = True})
                Catch
                End Try
            End If
        End Sub

    End Class

End Namespace
