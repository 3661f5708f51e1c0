Imports System.Threading.Tasks
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Update check: asks the update server (Version.INIFileData.UpdateServerURL, GET "/latest" →
    ''' JSON {"version":"a.b.c","url":"..."}) for the newest version. The check starts in the
    ''' background when the object is made; DoUpdate then offers the
    ''' download when the server has a newer version.
    ''' </summary>
    Public Class clsUpdate

        Private ReadOnly _App As clsApplication
        Private ReadOnly _Pruefung As Task
        Private _HasError As Boolean = True
        Private _NewVersion As String = ""
        Private _DownloadURL As String = ""

        ''' <summary>Set when the user cancelled closing the program (no update is installed on close then).</summary>
        Public Property ApplicationCloseCanceled As Boolean

        ''' <summary>Starts the check in the background.</summary>
        Public Sub New(oApp As clsApplication)
            _App = oApp
            _Pruefung = Task.Run(AddressOf Pruefe)
        End Sub

        Private Sub Pruefe()
            Try
                Dim Server As String = CStr(If(_App.Version.INIFileData.UpdateServerURL, "")).Trim
                If Server = "" Then Return
                Using web As New Net.Http.HttpClient With {.Timeout = TimeSpan.FromSeconds(10)}
                    Dim Antwort = web.GetStringAsync(Server.TrimEnd("/"c) & "/latest").Result
                    Using doc = System.Text.Json.JsonDocument.Parse(Antwort)
                        Dim e As System.Text.Json.JsonElement
                        If doc.RootElement.TryGetProperty("version", e) Then _NewVersion = e.GetString
                        If doc.RootElement.TryGetProperty("url", e) Then _DownloadURL = e.GetString
                    End Using
                End Using
                _HasError = (_NewVersion = "")
            Catch ex As Exception
                _HasError = True
            End Try
        End Sub

        ''' <summary>True when no update server is set or it could not be asked (waits for the check).</summary>
        Public ReadOnly Property HasError As Boolean
            Get
                _Pruefung.Wait()
                Return _HasError
            End Get
        End Property

        Public ReadOnly Property NewVersion As String
            Get
                _Pruefung.Wait()
                Return _NewVersion
            End Get
        End Property

        Public ReadOnly Property DownloadURL As String
            Get
                _Pruefung.Wait()
                Return _DownloadURL
            End Get
        End Property

        ''' <summary>True when the server version is newer than the running one.</summary>
        Public ReadOnly Property IsNewer As Boolean
            Get
                Dim Neu As Version = Nothing, Alt As Version = Nothing
                If Not Version.TryParse(NewVersion, Neu) OrElse Not Version.TryParse(_App.Version.Version, Alt) Then Return False
                Return Neu > Alt
            End Get
        End Property

        ''' <summary>Offers the download of a newer version (nothing when there is none or in a test run).</summary>
        Public Sub DoUpdate()
            If HasError OrElse Not IsNewer OrElse _App.TestLauf OrElse _App.TestLaufUnbeaufsichtigt Then Return
            Dim Text As String = "Die Version " & NewVersion & " von " & _App.Version.AppTitle & " ist verfügbar (installiert: " & _App.Version.Version & ")."
            If DownloadURL = "" Then
                _App.ShowTaskDialog(_App.System.MainWindow, _App.Version.AppTitle, Text, Microsoft.Samples.TaskDialogIcon.Information)
            ElseIf _App.ShowTaskDialog(_App.System.MainWindow, _App.Version.AppTitle, Text & vbNewLine & vbNewLine & "Möchten Sie die neue Version jetzt herunterladen?",
                                       Microsoft.Samples.TaskDialogIcon.Information, "", Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No) = NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons.Yes Then
                Try
                    Process.Start(New ProcessStartInfo(DownloadURL) With {.UseShellExecute = True})
                Catch ex As Exception
                    _App.AddErrorLog(ex.Message, "MultiBaseCS", "clsUpdate", "DoUpdate", 0, 0, DownloadURL, False)
                End Try
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Release of observations to a third party ("Herausgabe"): an Excel export of the chosen
    ''' observations whose file and recipient are logged in the application log.
    ''' </summary>
    Public Class clsHerausgabe

        Public Property Eigentuemer As Form
        Public Property Application As clsApplication

        Public Sub New(oApp As clsApplication)
            Application = oApp
        End Sub

        ''' <summary>Runs the release assistant; True when the file was written.</summary>
        Public Function Start() As Boolean
            Dim Empfaenger As String = ""
            Using f As New Form
                Dim Felder = InitDialog(f, "Herausgabe", 400, 150, "Weiter")
                Dim txt = AddField(Felder, "Empfänger der Daten:", New TextBox)
                AddHandler OkButton(f).Click, Sub() If txt.Text.Trim <> "" Then f.DialogResult = DialogResult.OK
                If f.ShowDialog(Eigentuemer) <> DialogResult.OK Then Return False
                Empfaenger = txt.Text.Trim
            End Using
            Dim Export As New clsExport With {.Eigentuemer = Eigentuemer, .Application = Application, .Type = eExportTypes.Excel_Observations,
                                             .DataSourceMode = eDataSourceMode.Datenbank, .ZeigeQuelle = False}
            If Not Export.ShowAssistent() Then Return False
            Dim Fehler As String = ""
            If Not Export.StartExport(Fehler, False) Then
                Application.ShowTaskDialog(Eigentuemer, "Herausgabe", Fehler, Microsoft.Samples.TaskDialogIcon.Warning)
                Return False
            End If
            Application.AddApplicationLog("clsHerausgabe", "Start", "Herausgabe", Empfaenger & ": " & Export.FileName)
            Return True
        End Function

    End Class

End Namespace
