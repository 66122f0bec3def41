' Stand-in for the maker's MyDBTools component, which is not in this repository: only the members
' that src/ calls (WebMsgBox's message table), running the SQL through System.Data.SqlClient.
Imports System.Data
Imports System.Data.SqlClient

Namespace MyDBTools
    Public Class DBBaseTool
        Public Class ParameterCollection
            Inherits Collections.Generic.List(Of SqlParameter)
        End Class
    End Class

    Public Class DBSQLTool
        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parValue As Object, ByVal parType As SqlDbType) As SqlParameter
            Dim objParam As New SqlParameter(parName, parType)
            objParam.Value = If(parValue, DBNull.Value)
            Return objParam
        End Function

        ''' <summary>Runs the SQL on the connection with the parameters; returns the rows affected.</summary>
        Public Shared Function GetDBExec(ByVal parSql As String, ByVal parParams As DBBaseTool.ParameterCollection, ByVal parSqlCn As SqlConnection) As Integer
            Using objCmd As New SqlCommand(parSql, parSqlCn)
                If parParams IsNot Nothing Then objCmd.Parameters.AddRange(parParams.ToArray())
                Dim isClosed As Boolean = parSqlCn.State = ConnectionState.Closed
                If isClosed Then parSqlCn.Open()
                Try
                    Return objCmd.ExecuteNonQuery()
                Finally
                    If isClosed Then parSqlCn.Close()
                End Try
            End Using
        End Function
    End Class
End Namespace
