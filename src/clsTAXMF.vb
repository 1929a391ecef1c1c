Imports System.Data.OracleClient
Namespace clsTAXMF
    ''' <summary>
    ''' 消費税マスタ（TAXMF）: RITU1 applies before the change date ZDATE (yyyymmdd), RITU2 from it on.
    ''' </summary>
    Public Class mclsTAXMF

        Public Structure udtTAXMF
            Public mintZDATE As Integer             '税率変更日
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtTAXMF() As udtTAXMF
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mdecRITU1 As Decimal
        Public mdecRITU2 As Decimal

        ''' <summary>Reads the row of mintKAISYA and mintCD into mudtTAXMF(0) and the rates; False when there is none.</summary>
        Public Function fncTAXMF_Check() As Boolean
            Dim dtb As DataTable = mobjcommDB.pfcGetTable("SELECT * FROM TAXMF WHERE KAISYA = :KAISYA AND CD = :CD",
                                                          "KAISYA", mintKAISYA, "CD", mintCD)
            If dtb.Rows.Count = 0 Then Return False
            mudtTAXMF(0).mintZDATE = CInt(dtb.Rows(0)("ZDATE"))
            mdecRITU1 = CDec(dtb.Rows(0)("RITU1"))
            mdecRITU2 = CDec(dtb.Rows(0)("RITU2"))
            Return True
        End Function

    End Class
End Namespace
