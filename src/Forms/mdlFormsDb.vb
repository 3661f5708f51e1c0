Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms

    ''' <summary>Parameterised SQL on the open connection of an application object ("@name" parameters).</summary>
    Friend Module mdlFormsDb

        ''' <summary>A transaction of this helper (DbBeginTransaction); it takes precedence over the application's.</summary>
        <ThreadStatic> Private _Tx As IDbTransaction

        ''' <summary>Starts a transaction used by the following Db* calls of this thread until DbEndTransaction.</summary>
        Friend Sub DbBeginTransaction(oApp As clsApplication)
            _Tx = CType(oApp.Database.OLEDBConnection, IDbConnection).BeginTransaction()
        End Sub

        ''' <summary>Commits or rolls back the transaction of DbBeginTransaction (no-op without one).</summary>
        Friend Sub DbEndTransaction(Commit As Boolean)
            If _Tx Is Nothing Then Return
            Try
                If Commit Then _Tx.Commit() Else _Tx.Rollback()
            Finally
                _Tx.Dispose()
                _Tx = Nothing
            End Try
        End Sub

        ''' <summary>Name/value pairs ("@a", 1, "@b", "x", ...) as the parameters of a query.</summary>
        Private Function Paare(Parameter As Object()) As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)
            If Parameter IsNot Nothing Then
                For i As Integer = 0 To Parameter.Length - 2 Step 2
                    d(CStr(Parameter(i))) = Parameter(i + 1)
                Next
            End If
            Return d
        End Function

        ''' <summary>The transaction of DbBeginTransaction, else the application's.</summary>
        Private Function Transaktion(oApp As clsApplication) As Object
            Return If(_Tx, CObj(oApp.Database.OLEDBTransaction))
        End Function

        ''' <summary>Runs a query and returns its rows.</summary>
        Friend Function DbQuery(oApp As clsApplication, Sql As String, ParamArray Parameter As Object()) As DataTable
            Return oApp.NetObjects.Access.GetDataTable(oApp.Database.OLEDBConnection, Sql, Paare(Parameter), Transaktion(oApp), 0, oApp.Database.CommandTimeOut)
        End Function

        ''' <summary>Runs a statement and returns the number of rows changed.</summary>
        Friend Function DbExecute(oApp As clsApplication, Sql As String, ParamArray Parameter As Object()) As Integer
            Return oApp.NetObjects.Access.ExecuteNonQuery(oApp.Database.OLEDBConnection, Sql, Paare(Parameter), Transaktion(oApp), oApp.Database.CommandTimeOut)
        End Function

        ''' <summary>Runs a query and returns the first value (Nothing when there is no row).</summary>
        Friend Function DbScalar(oApp As clsApplication, Sql As String, ParamArray Parameter As Object()) As Object
            Return oApp.NetObjects.Access.ExecuteScalar(oApp.Database.OLEDBConnection, Sql, Paare(Parameter), Transaktion(oApp), oApp.Database.CommandTimeOut)
        End Function

        ''' <summary>Column names of a table (case-insensitive set; empty when the table is missing).</summary>
        Friend Function DbColumns(oApp As clsApplication, Table As String) As HashSet(Of String)
            Dim Namen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Try
                For Each c As DataColumn In DbQuery(oApp, "SELECT * FROM " & Table & " WHERE 1=0").Columns
                    Namen.Add(c.ColumnName)
                Next
            Catch
            End Try
            Return Namen
        End Function

        ''' <summary>True if the open database has the table.</summary>
        Friend Function DbHasTable(oApp As clsApplication, Table As String) As Boolean
            Try
                DbQuery(oApp, "SELECT * FROM " & Table & " WHERE 1=0")
                Return True
            Catch
                Return False
            End Try
        End Function

    End Module

End Namespace
