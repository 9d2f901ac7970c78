Imports System.Configuration
Imports Npgsql

Namespace THEMEPROCBS.DAL_THEMEPROCBS

    ' The data access class: it opens the PostgreSQL database named by the connection string
    ' "THEMEPROCBS" (web.config / app.config) and runs SQL whose values travel as parameters
    ' @p0, @p1, ... in the order they are given.
    Public Class clsTHEMEPROCBS

        ''' <summary>
        ''' Read from configuration on every access; without a "THEMEPROCBS" entry,
        ''' ConnectionStrings returns Nothing and reading its ConnectionString throws.
        ''' </summary>
        Public Shared ReadOnly Property ConnectionString() As String
            Get
                Return ConfigurationManager.ConnectionStrings("THEMEPROCBS").ConnectionString
            End Get
        End Property

        ''' <summary>
        ''' Returns a connection that is already open and now belongs to the caller, who must
        ''' dispose it; the instance FnGetDataTable and FnExecute do so with Using.
        ''' </summary>
        Public Function FnOpen() As NpgsqlConnection
            Dim objCon As New NpgsqlConnection(ConnectionString)
            objCon.Open()
            Return objCon
        End Function

        Public Shared Function FnCommand(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal StrSql As String, ByVal ParamArray Values() As Object) As NpgsqlCommand
            Dim objCmd As New NpgsqlCommand(StrSql, objCon, objTrn)
            For intCtr As Integer = 0 To Values.Length - 1
                objCmd.Parameters.AddWithValue("p" & intCtr, If(Values(intCtr), DBNull.Value))
            Next
            Return objCmd
        End Function

        ''' <summary>
        ''' Each call opens its own connection with no transaction; Using closes it even though
        ''' Return leaves from inside the block.
        ''' </summary>
        Public Function FnGetDataTable(ByVal StrSql As String, ByVal ParamArray Values() As Object) As DataTable
            Using objCon As NpgsqlConnection = FnOpen()
                Return FnGetDataTable(objCon, Nothing, StrSql, Values)
            End Using
        End Function

        ''' <summary>
        ''' The Shared overload runs on a connection and transaction the caller already holds, so
        ''' several statements can share one transaction. The table is named "Table".
        ''' </summary>
        Public Shared Function FnGetDataTable(ByVal objCon As NpgsqlConnection, ByVal objTrn As NpgsqlTransaction, ByVal StrSql As String, ByVal ParamArray Values() As Object) As DataTable
            Dim dtRes As New DataTable("Table")
            Using objCmd As NpgsqlCommand = FnCommand(objCon, objTrn, StrSql, Values)
                Using objRdr As NpgsqlDataReader = objCmd.ExecuteReader()
                    ' Load reads every row before the reader and the command are disposed, so the
                    ' table still holds its rows once the connection is closed.
                    dtRes.Load(objRdr)
                End Using
            End Using
            Return dtRes
        End Function

        ''' <summary>
        ''' Returns the number of rows affected. Each call uses a connection of its own, so two
        ''' calls never share a transaction.
        ''' </summary>
        Public Function FnExecute(ByVal StrSql As String, ByVal ParamArray Values() As Object) As Integer
            Using objCon As NpgsqlConnection = FnOpen()
                Using objCmd As NpgsqlCommand = FnCommand(objCon, Nothing, StrSql, Values)
                    Return objCmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

    End Class

End Namespace
