Imports System.Data.OracleClient
Namespace clsSNAME
    ''' <summary>
    ''' 名称マスタ（SNAME）: names by MAIN (kind) and SUB (code).
    ''' </summary>
    Public Class mclsSNAME

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKaisya As Integer
        Public mintMain As Integer
        Public mlngSub As Long
        Public mstrSname_Name As String = ""

        ''' <summary>Sets mstrSname_Name to the name of mintKaisya, mintMain and mlngSub; "" and False when there is none.</summary>
        Public Function fncSname_Check() As Boolean
            Dim dtb As DataTable = mobjcommDB.pfcGetTable("SELECT NM FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB",
                                                          "KAISYA", mintKaisya, "MAIN", mintMain, "SUB", mlngSub)
            mstrSname_Name = ""
            If dtb.Rows.Count = 0 Then Return False
            mstrSname_Name = dtb.Rows(0)("NM").ToString
            Return True
        End Function

    End Class
End Namespace
