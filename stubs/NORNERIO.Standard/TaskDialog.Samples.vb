' Stand-in for the TaskDialog sample code (Microsoft.Samples): the enums the program passes; the dialog itself is a WinForms form.
Namespace Microsoft.Samples

    ''' <summary>Buttons of a task dialog (flags, combined with Or).</summary>
    <Flags>
    Public Enum TaskDialogCommonButtons
        None = 0
        Ok = 1
        Yes = 2
        No = 4
        Cancel = 8
        Retry = 16
        Close = 32
    End Enum

    ''' <summary>Icons of a task dialog.</summary>
    Public Enum TaskDialogIcon
        None = 0
        InformationGlyph = 1
        WarningGlyph = 2
        Shield = 65532
        Information = 65533
        [Error] = 65534
        Warning = 65535
    End Enum

End Namespace
