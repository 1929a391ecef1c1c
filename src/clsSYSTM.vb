Imports System.Data.OracleClient
Namespace clsSYSTM
    ''' <summary>
    ''' システムマスタ（SYSTM）: the company's name, address, TEL, FAX and tax rounding.
    ''' </summary>
    Public Class mclsSYSTM

        ''' <summary>
        ''' One company row, keyed by mintKAISYA, which the caller sets in mudtSYSTM(0) before
        ''' fncシステム_get.
        ''' </summary>
        Public Structure udtSYSTM
            Public mintKAISYA As Integer
            Public mstrNM As String
            Public mstrADDR1 As String
            Public mstrADDR2 As String
            Public mstrZIPCD As String
            Public mstrTEL As String
            Public mstrFAX As String
            Public mintHASU As Integer              '端数処理
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSYSTM(0) As udtSYSTM

        Public Sub subシステム_Clear_All()
            ' ReDim without Preserve replaces the array with one default element, so mintKAISYA
            ' becomes 0 and must be set again before the next read.
            ReDim mudtSYSTM(0)
        End Sub

        ''' <summary>Reads the row of mudtSYSTM(0).mintKAISYA into mudtSYSTM(0); False when there is none.</summary>
        Public Function fncシステム_get() As Boolean
            Dim dtb As DataTable = mobjcommDB.pfcGetTable("SELECT * FROM SYSTM WHERE KAISYA = :KAISYA", "KAISYA", mudtSYSTM(0).mintKAISYA)
            ' When there is no row, the previous values stay untouched.
            If dtb.Rows.Count = 0 Then Return False
            With mudtSYSTM(0)
                .mstrNM = dtb.Rows(0)("NM").ToString
                .mstrADDR1 = dtb.Rows(0)("ADDR1").ToString
                .mstrADDR2 = dtb.Rows(0)("ADDR2").ToString
                .mstrZIPCD = dtb.Rows(0)("ZIPCD").ToString
                .mstrTEL = dtb.Rows(0)("TEL").ToString
                .mstrFAX = dtb.Rows(0)("FAX").ToString
                ' HASU must not be NULL, because CInt cannot convert DBNull. NULL text columns
                ' above become "" through ToString.
                .mintHASU = CInt(dtb.Rows(0)("HASU"))
            End With
            Return True
        End Function

    End Class
End Namespace
