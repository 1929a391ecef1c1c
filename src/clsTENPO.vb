Imports System.Data.OracleClient
Namespace clsTENPO
    ''' <summary>
    ''' 店舗マスタ（TENPO）: the shop's bank account for payments.
    ''' </summary>
    Public Class mclsTENPO

        Public Structure udtTENPO
            Public mintKAISYA As Integer
            Public mintCD As Integer
            Public mstrFBANK As String              '振込銀行
            Public mstrFSTEN As String              '振込支店
            Public mintKKUBN As Integer             '口座区分（0:普通 1:当座）
            Public mlngFKOZA As Long                '口座番号
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtTENPO(0) As udtTENPO

        ''' <summary>Reads the row of mudtTENPO(0)'s KAISYA and CD into mudtTENPO(0); False when there is none.</summary>
        Public Function fnc店舗_get() As Boolean
            Dim dtb As DataTable = mobjcommDB.pfcGetTable("SELECT * FROM TENPO WHERE KAISYA = :KAISYA AND CD = :CD",
                                                          "KAISYA", mudtTENPO(0).mintKAISYA, "CD", mudtTENPO(0).mintCD)
            If dtb.Rows.Count = 0 Then Return False
            With mudtTENPO(0)
                .mstrFBANK = dtb.Rows(0)("FBANK").ToString
                .mstrFSTEN = dtb.Rows(0)("FSTEN").ToString
                .mintKKUBN = CInt(dtb.Rows(0)("KKUBN"))
                .mlngFKOZA = CLng(dtb.Rows(0)("FKOZA"))
            End With
            Return True
        End Function

    End Class
End Namespace
