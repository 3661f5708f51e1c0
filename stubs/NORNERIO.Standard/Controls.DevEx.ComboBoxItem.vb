' Stand-in for the maker's general library: NORNERIO.Standard.Controls.DevEx.ComboBoxItem (a text/value pair for combo boxes).
Namespace NORNERIO.Standard.Controls.DevEx

    ''' <summary>A combo box entry: shows Text, carries Value.</summary>
    Public Class ComboBoxItem
        Public Sub New(Text As String, Value As String)
            Me.Text = If(Text, "")
            Me.Value = If(Value, "")
        End Sub

        Public Property Text As String
        Public Property Value As String

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

End Namespace
