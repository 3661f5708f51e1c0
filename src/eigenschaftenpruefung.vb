Imports System.IO

''' <summary>
''' The checks of the system's properties that PrepareStart runs on a pool thread while the
''' licence is checked: each problem found is one line of the returned list.
''' </summary>
Module eigenschaftenpruefung

    Public Function Pruefe(Functions As Object) As List(Of String)
        Dim lFehler As New List(Of String)

        For Each sOrdner As String In {Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Path.GetTempPath()}
            Try
                Dim sDatei As String = Path.Combine(sOrdner, "MultiBaseCS_" & Guid.NewGuid().ToString("N") & ".tmp")
                File.WriteAllText(sDatei, "")
                File.Delete(sDatei)
            Catch ex As Exception
                lFehler.Add("Im Ordner «" & sOrdner & "» kann nicht geschrieben werden: " & ex.Message)
            End Try
        Next

        Dim oBereich As Rectangle = Screen.PrimaryScreen.Bounds
        If oBereich.Width < 1024 OrElse oBereich.Height < 600 Then
            lFehler.Add("Die Bildschirmauflösung " & oBereich.Width & "x" & oBereich.Height & " ist kleiner als 1024x600.")
        End If

        Return lFehler
    End Function

End Module
