' Enumerations of the interfaces (imports and exports). NORNERIO.MultiBaseCS.Interfaces.clsEnums is a namespace, not a
' class, so that files importing both NORNERIO.MultiBaseCS.BaseClasses and NORNERIO.MultiBaseCS.Interfaces still mean
' BaseClasses.clsEnums when they write clsEnums.

Namespace Global.NORNERIO.MultiBaseCS.Interfaces.clsEnums

    ' Which folder the BirdBase import shows.
    Public Enum eTypeBirdBaseStatus As Integer
        Aufnahme = 0
        Aufnahme_In_Ordner = 1
        Auswertwerte_In_Ordner = 2
        import_Ordner = 3
    End Enum

    ' Kind of an Insectis export; None = 0 = a plain export.
    Public Enum eTypeInsectis As Integer
        None = 0
        InsectIS = 1
        MykIS = 2
    End Enum

End Namespace
