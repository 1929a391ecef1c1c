' Stand-in for System.Data.OracleClient and the Oracle server, which can't run on these machines.
' It holds only the members that HS0910 calls and hands on to MySqlConnector against MariaDB, whose
' session runs in sql_mode ORACLE so that the project's Oracle SQL (DUAL, SYSDATE, TO_CHAR,
' seq.NEXTVAL) runs as written. :name parameters are sent as @name.
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Friend ReadOnly mcnn As MySqlConnection

        Public Sub New(ByVal strConnection As String)
            mcnn = New MySqlConnection(strConnection)
        End Sub

        Public Sub Open()
            mcnn.Open()
            Call New MySqlCommand("SET SESSION sql_mode = 'ORACLE'", mcnn).ExecuteNonQuery()
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits Collections.Generic.Dictionary(Of String, Object)

        Public Sub AddWithValue(ByVal strName As String, ByVal objValue As Object)
            Add("@" & strName.TrimStart(":"c), objValue)
        End Sub
    End Class

    Public Class OracleCommand
        Public ReadOnly Parameters As New OracleParameterCollection
        Private ReadOnly mcmd As MySqlCommand

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
            mcmd = New MySqlCommand(Regex.Replace(strSQL, "(?<![\w'])[:](\w+)", "@$1"), cnn.mcnn)
        End Sub

        Friend Function fncCommand() As MySqlCommand
            mcmd.Parameters.Clear()
            For Each objParam In Parameters
                mcmd.Parameters.AddWithValue(objParam.Key, objParam.Value)
            Next
            Return mcmd
        End Function

        Public Function ExecuteScalar() As Object
            Return fncCommand().ExecuteScalar()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return fncCommand().ExecuteNonQuery()
        End Function
    End Class

    Public Class OracleDataAdapter
        Private ReadOnly mcmd As OracleCommand

        Public Sub New(ByVal cmd As OracleCommand)
            mcmd = cmd
        End Sub

        Public Function Fill(ByVal dtb As DataTable) As Integer
            Return New MySqlDataAdapter(mcmd.fncCommand()).Fill(dtb)
        End Function
    End Class
End Namespace
