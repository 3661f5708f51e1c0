Namespace Global.MultiBaseCS

    ''' <summary>Application module of the program (imported by clsMainRibbon.9); it has no members of its own.</summary>
    Public Module ModApp
    End Module

    ''' <summary>Database module of the program (imported by clsMainRibbon.9); it has no members of its own.</summary>
    Public Module ModDB
    End Module

    ''' <summary>Check module of the program (imported by frmRibbon.35); it has no members of its own.</summary>
    Public Module Checks
    End Module

End Namespace
