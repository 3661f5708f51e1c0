Imports NORNERIO.Standard.Components

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Application settings kept in the open database (tblParameter), read by ReadParameters:
    ''' the connection string of the reference database and the folder of the pictures.
    ''' </summary>
    Public Class clsApplication_Parameter

        Private ReadOnly _App As clsApplication

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        Public ReadOnly Property ConnectionStringReferenz As New clsParameterItem("ConnectionStringReferenz")
        Public ReadOnly Property PicturePath As New clsParameterItem("PicturePath")

        ''' <summary>Reads the values from the open database ("" without a connection).</summary>
        Public Sub ReadParameters()
            For Each p In {ConnectionStringReferenz, PicturePath}
                p.Value = If(_App.Database.OLEDBConnection Is Nothing, "", _App.Database.Parameter.GetValue(p.Name))
            Next
        End Sub

        ''' <summary>Writes a value into the open database.</summary>
        Public Sub Store(Item As clsParameterItem)
            _App.Database.Parameter.SetValue(Item.Name, Item.Value)
        End Sub

    End Class

    Public Class clsParameterItem
        Public Sub New(Name As String)
            Me.Name = Name
        End Sub
        Public ReadOnly Property Name As String
        Public Property Value As String = ""
    End Class

End Namespace
