' Stand-in for the maker's general library: NORNERIO.Standard.BaseClasses.clsGlobalFunctions (number test).
Namespace NORNERIO.Standard.BaseClasses.clsGlobalFunctions

    ''' <summary>Reached as NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber.</summary>
    Public Module mdlGlobalFunctions

        ''' <summary>True when the value is a number, or a string that parses as one (current or invariant culture).</summary>
        Public Function IsNumber(Value As Object) As Boolean
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return False
            If TypeOf Value Is Boolean OrElse TypeOf Value Is Date Then Return False
            If TypeOf Value Is String Then
                Dim s As String = CStr(Value).Trim
                If s = "" Then Return False
                Dim d As Double
                Return Double.TryParse(s, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture, d) OrElse
                       Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
            End If
            Return IsNumeric(Value)
        End Function

    End Module

End Namespace
