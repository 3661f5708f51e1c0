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

        Private Function NeuerBefehl(oApp As clsApplication, Sql As String, Parameter As Object()) As IDbCommand
            Dim cmd As IDbCommand = CType(oApp.Database.OLEDBConnection, IDbConnection).CreateCommand()
            cmd.CommandText = Sql
            If _Tx IsNot Nothing Then
                cmd.Transaction = _Tx
            ElseIf oApp.Database.OLEDBTransaction IsNot Nothing Then
                cmd.Transaction = CType(oApp.Database.OLEDBTransaction, IDbTransaction)
            End If
            If oApp.Database.CommandTimeOut > 0 Then cmd.CommandTimeout = oApp.Database.CommandTimeOut
            ' Parameter holds name/value pairs: "@a", 1, "@b", "x", ...
            If Parameter IsNot Nothing Then
                For i As Integer = 0 To Parameter.Length - 2 Step 2
                    Dim p As IDbDataParameter = cmd.CreateParameter()
                    p.ParameterName = CStr(Parameter(i))
                    p.Value = If(Parameter(i + 1), DBNull.Value)
                    cmd.Parameters.Add(p)
                Next
            End If
            Return cmd
        End Function

        ''' <summary>Runs a query and returns its rows.</summary>
        Friend Function DbQuery(oApp As clsApplication, Sql As String, ParamArray Parameter As Object()) As DataTable
            Using cmd = NeuerBefehl(oApp, Sql, Parameter)
                Using r = cmd.ExecuteReader()
                    Dim dt As New DataTable
                    Call New DataSet With {.EnforceConstraints = False}.Tables.Add(dt)
                    dt.Load(r)
                    Return dt
                End Using
            End Using
        End Function

        ''' <summary>Runs a statement and returns the number of rows changed.</summary>
        Friend Function DbExecute(oApp As clsApplication, Sql As String, ParamArray Parameter As Object()) As Integer
            Using cmd = NeuerBefehl(oApp, Sql, Parameter)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Runs a query and returns the first value (Nothing when there is no row).</summary>
        Friend Function DbScalar(oApp As clsApplication, Sql As String, ParamArray Parameter As Object()) As Object
            Using cmd = NeuerBefehl(oApp, Sql, Parameter)
                Dim v = cmd.ExecuteScalar()
                If v Is DBNull.Value Then Return Nothing
                Return v
            End Using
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
