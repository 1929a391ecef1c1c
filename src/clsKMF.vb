Imports System.Data.OracleClient
Namespace clsKMF
    ''' <summary>
    ''' 顧客マスタ（KMF）: the customer's address.
    ''' </summary>
    Public Class mclsKMF

        ''' <summary>
        ''' One customer row: the caller sets KAISYA and CD before fnc顧客_get, and that call fills
        ''' the other three fields.
        ''' </summary>
        Public Structure udtKMF
            Public mintKAISYA As Integer
            Public mlngCD As Long
            Public mstrZIPCD As String
            Public mstrADDR1 As String
            Public mstrADDR2 As String
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' Only element 0 is used. It starts as a default udtKMF, so its strings are Nothing until
        ''' a read succeeds.
        ''' </summary>
        Public mudtKMF(0) As udtKMF

        ''' <summary>Reads the row of mudtKMF(0)'s KAISYA and CD into mudtKMF(0); False when there is none.</summary>
        Public Function fnc顧客_get() As Boolean
            Dim dtb As DataTable = mobjcommDB.pfcGetTable("SELECT * FROM KMF WHERE KAISYA = :KAISYA AND CD = :CD",
                                                          "KAISYA", mudtKMF(0).mintKAISYA, "CD", mudtKMF(0).mlngCD)
            ' When no row matches, the address fields keep whatever they held before, so callers
            ' must check the result.
            If dtb.Rows.Count = 0 Then Return False
            With mudtKMF(0)
                .mstrZIPCD = dtb.Rows(0)("ZIPCD").ToString
                .mstrADDR1 = dtb.Rows(0)("ADDR1").ToString
                .mstrADDR2 = dtb.Rows(0)("ADDR2").ToString
            End With
            Return True
        End Function

    End Class
End Namespace
