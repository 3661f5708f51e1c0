Imports NORNERIO.Standard.DevEx

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses.DevEx

    ''' <summary>The stored visual theme of the options (ViewSettings.VisualTheme).</summary>
    Public NotInheritable Class clsErscheinungsbild

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The stored theme as a valid index of the WXI compact styles: a valid index stays, a
        ''' style value (negative, older settings) becomes its index, anything else becomes 0.
        ''' </summary>
        Public Shared Function Normalisiere(VisualTheme As Integer) As Integer
            If VisualTheme < 0 Then Return Math.Max(0, clsRibbon.GetWXICompactIndex(VisualTheme))
            If clsRibbon.GetWXICompactIndex(clsRibbon.GetWXICompactStyle(VisualTheme)) = VisualTheme Then Return VisualTheme
            Return 0
        End Function

    End Class

End Namespace
