Imports System.Data.OracleClient
Namespace clsCommDB
    ''' <summary>
    ''' 共通DBクラス: the connection to MATE and the values that every screen reads from it.
    ''' </summary>
    Public Class mclsCommDB

        ''' <summary>
        ''' pfcGetSysdate and pfcGetSeikySEQ_999 call ExecuteScalar on this connection directly, so
        ''' it must already be open for them.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mintSYSDATE As Integer               'システム日付(yyyymmdd)
        Public mintSeikySEQ_999 As Integer          '請求書連番

        ''********************************************************************************
        ''*  処理概要     :システム日付の取得（mintSYSDATE）
        ''********************************************************************************
        Public Sub pfcGetSysdate()
            ' The server's date is read as text yyyymmdd and made an Integer, so "20261220" gives
            ' 20261220 and dates compare as plain numbers.
            mintSYSDATE = CInt(New OracleCommand("SELECT TO_CHAR(SYSDATE,'YYYYMMDD') FROM DUAL", mcnnMate).ExecuteScalar())
        End Sub

        ''********************************************************************************
        ''*  処理概要     :請求書連番の採番（mintSeikySEQ_999）
        ''********************************************************************************
        Public Sub pfcGetSeikySEQ_999()
            ' Each call takes the next value of the sequence, so every call gives a new number
            ' even if the caller then discards it, since a sequence is not rolled back.
            mintSeikySEQ_999 = CInt(New OracleCommand("SELECT SEIKYSEQ_999.NEXTVAL FROM DUAL", mcnnMate).ExecuteScalar())
        End Sub

        ''********************************************************************************
        ''*  処理概要     :SELECT文の結果をDataTableで返す
        ''*  機能         :objParams は パラメータ名, 値, パラメータ名, 値 … の順
        ''********************************************************************************
        Public Function pfcGetTable(ByVal strSQL As String, ByVal ParamArray objParams() As Object) As DataTable
            Dim cmd As New OracleCommand(strSQL, mcnnMate)
            ' Items are read two at a time. With an odd count, the last name has no value and is
            ' skipped: five items give only the pairs 0-1 and 2-3, and none give no parameters.
            For intI As Integer = 0 To objParams.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(objParams(intI)), objParams(intI + 1))
            Next
            pfcGetTable = New DataTable
            ' Fill adds the result's columns and rows to a table made new on each call, so a
            ' caller may keep the table it gets.
            Call New OracleDataAdapter(cmd).Fill(pfcGetTable)
        End Function

    End Class
End Namespace
