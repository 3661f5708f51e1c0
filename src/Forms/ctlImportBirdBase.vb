' BirdBase import: lists the files in the import folder of the chosen stage.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    Public Class ctlImportBirdBase
        Inherits ctlModulListe

        Public Event RefreshStatusBar()
        Public Event RefreshButtons()

        Private _FolderMode As Interfaces.clsEnums.eTypeBirdBaseStatus

        ''' <summary>No background work runs in this control, so it can always be closed.</summary>
        Public ReadOnly Property IsDoWork As Boolean = False

        Public ReadOnly Property NumSelectedRows As Integer
            Get
                Return NumSelected
            End Get
        End Property

        Public Overrides Property Application As clsApplication
            Get
                Return MyBase.Application
            End Get
            Set(value As clsApplication)
                MyBase.Application = value
                DateienLaden()
            End Set
        End Property

        ''' <summary>Stage folder shown (import, receiving, received, processing).</summary>
        Public Property FolderMode As Interfaces.clsEnums.eTypeBirdBaseStatus
            Get
                Return _FolderMode
            End Get
            Set(value As Interfaces.clsEnums.eTypeBirdBaseStatus)
                _FolderMode = value
                DateienLaden()
            End Set
        End Property

        ''' <summary>Folder of the stage: %LOCALAPPDATA%\MultiBaseCS\BirdBase\&lt;stage&gt;.</summary>
        Public ReadOnly Property Ordner As String
            Get
                Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "MultiBaseCS", "BirdBase", _FolderMode.ToString())
            End Get
        End Property

        Private Function GewaehlteDateien() As List(Of System.IO.FileInfo)
            Return Auswahl("Datei").Select(Function(n) New System.IO.FileInfo(System.IO.Path.Combine(Ordner, n))).Where(Function(f) f.Exists).ToList()
        End Function

        ''' <summary>Reports size and line count of the selected files.</summary>
        Public Sub CheckSelectedFiles()
            Hinweis("Dateien prüfen", String.Join(vbCrLf, GewaehlteDateien().Select(Function(f) f.Name & ": " & f.Length & " Bytes, " & System.IO.File.ReadLines(f.FullName).Count() & " Zeilen")))
        End Sub

        ''' <summary>Takes the selected files of the import folder over into the receiving folder.</summary>
        Public Sub ImportSelectedFiles()
            Dim Ziel As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Ordner), Interfaces.clsEnums.eTypeBirdBaseStatus.Aufnahme_In_Ordner.ToString())
            If Ziel = Ordner Then Return
            System.IO.Directory.CreateDirectory(Ziel)
            Dim Dateien = GewaehlteDateien()
            For Each F In Dateien
                F.MoveTo(System.IO.Path.Combine(Ziel, F.Name))
            Next
            DateienLaden()
            Hinweis("Dateien übernehmen", Dateien.Count & " Datei(en) nach " & Ziel & " übernommen.")
        End Sub

        ''' <summary>Creates the folder of the stage shown and opens it in the file manager of the system.</summary>
        Public Sub OpenFolder()
            System.IO.Directory.CreateDirectory(Ordner)
            Try
                Process.Start(Ordner)
            Catch ex As Exception
                Hinweis("Ordner öffnen", Ordner)
            End Try
        End Sub

        Private Sub DateienLaden()
            Dim Dt As New DataTable
            Dt.Columns.Add("Datei")
            Dt.Columns.Add("Geändert", GetType(Date))
            Dt.Columns.Add("Größe", GetType(Long))
            Dim Info As New System.IO.DirectoryInfo(Ordner)
            If Info.Exists Then
                For Each F In Info.GetFiles().OrderBy(Function(x) x.Name)
                    Dt.Rows.Add(F.Name, F.LastWriteTime, F.Length)
                Next
            End If
            Zeige(Dt)
            RaiseEvent RefreshStatusBar()
            RaiseEvent RefreshButtons()
        End Sub

        Protected Overrides Sub AuswahlGeaendert()
            RaiseEvent RefreshButtons()
        End Sub
    End Class

End Namespace
