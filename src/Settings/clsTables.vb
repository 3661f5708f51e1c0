' The program's table catalogue: the schema version it expects and the ids of its tables.
Namespace Global.NORNERIO.MultiBaseCS.Tables

    Public Class clsTables

        ''' <summary>
        ''' Ids of the program's tables (worker items, reference-list editor). 0 is left free: the reference-list
        ''' combo uses key 0 for "keine Auswahl".
        ''' </summary>
        Public Enum eTables As Integer
            Beobachtungen = 1
        End Enum

        ''' <summary>
        ''' The table version this program's schema has (stored as the parameter "TableVersion" of a database
        ''' it creates or updates). It is above 318, the version that triggers the one-time MTB grid cleanup in
        ''' frmRibbon.6, and at least MinTableVersion 205.
        ''' </summary>
        Public Const cTableVersion As Integer = 321

        Public ReadOnly Property TableVersion As Integer
            Get
                Return cTableVersion
            End Get
        End Property

    End Class

End Namespace
