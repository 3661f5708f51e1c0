' Reference-list database of the program: connection, species table, export (used by ctlReferenzEditor and the export menu)
Imports System.Data.Common
Imports NORNERIO.MultiBaseCS.Tables.clsTables

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

Public Class clsReferenzEditor

    ''' <summary>The open reference database.</summary>
    Public Class clsDataBase
        Public Property Connection As DbConnection
    End Class

    Public Class clsTable
        Public Property Table As eTables
        Public Property Caption As String
    End Class

    Public Class clsTableList
        Public Function Table(t As eTables) As clsTable
            Return New clsTable With {.Table = t, .Caption = t.ToString}
        End Function
    End Class

    Private ReadOnly _App As clsApplication
    Public Property Eigentuemer As Form
    Public ReadOnly Property DataBase As New clsDataBase
    Public ReadOnly Property DataBase_Tables As New clsTableList
    ' The reference database here holds species only: no editable reference tables, biotope or user lists, detail groups.
    Public ReadOnly Property User_EditReferenceTables As New List(Of eTables)
    Public ReadOnly Property User_EditBiotopLists As New List(Of Integer)
    Public ReadOnly Property User_EditUserRefLists As New List(Of Integer)
    Public ReadOnly Property DataBase_ArtenDetailGruppen As New Dictionary(Of Integer, String)

    Public Sub New(app As clsApplication)
        _App = app
    End Sub

    Public ReadOnly Property User_IsAdmin As Boolean
        Get
            Return _App.User.UserGroup = clsEnums.eUserGroup.DatabaseAdmin
        End Get
    End Property

    Public Function Get_BiotopName(ID As Integer) As String
        Return "Biotopliste " & ID.ToString
    End Function

    Public Function Get_UserFieldName(ID As Integer) As String
        Return "Liste " & ID.ToString
    End Function

    ''' <summary>Uses the database of the program as reference database.</summary>
    Public Sub DataBase_SetDataBaseStandard()
        DataBase.Connection = CType(_App.Database.OLEDBConnection, DbConnection)
    End Sub

    ''' <summary>Opens a SQLite reference database (a file path or a connection string); empty = the program's database.</summary>
    Public Sub DataBase_SetDataBasePath(PathOrConnectionString As String)
        Dim cs = If(PathOrConnectionString, "").Trim
        If cs = "" Then DataBase_SetDataBaseStandard() : Return
        If Not cs.Contains("=") Then cs = "Data Source=" & cs
        Dim conn As New System.Data.SQLite.SQLiteConnection(cs)
        Try
            conn.Open()
            DataBase.Connection = conn
        Catch ex As Exception
            conn.Dispose()
            DataBase.Connection = Nothing
        End Try
    End Sub

    Public Function DataBase_IsReferenzDB() As Boolean
        Try
            Return DataBase.Connection IsNot Nothing AndAlso GetTable("SELECT COUNT(*) FROM tblArten") IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetTable(sql As String, ParamArray args() As Object) As DataTable
        Return _App.NetObjects.Access.GetDataTable(DataBase.Connection, sql, clsAccess.Parameter(args))
    End Function

    ''' <summary>Species of a category (0 = all) of the reference database.</summary>
    Public Function Arten(ID_Kategorie As Integer) As DataTable
        Return GetTable("SELECT ID_Art, ID_Kategorie, Art_Deutsch, Art_Wissenschaftlich FROM tblArten WHERE @p0 = 0 OR ID_Kategorie = @p0 ORDER BY Art_Wissenschaftlich", ID_Kategorie)
    End Function

    ''' <summary>Writes the species of a category as a semicolon-separated text file (UTF-8, header line).</summary>
    Public Function Do_ExportData(FileName As String, ID_Kategorie As Integer) As Boolean
        Try
            NORNERIO.MultiBaseCS.Forms.DevEx.WriteCsv(Arten(ID_Kategorie), FileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

End Namespace
