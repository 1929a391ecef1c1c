Namespace cls共通
    ''' <summary>
    ''' 消費税計算: tax in and out at mintTAX percent, rounded to mintInKeta decimals by mintInType
    ''' (0: 切捨て, 1: 四捨五入, 2: 切上げ; negative amounts away from zero as positive ones).
    ''' </summary>
    Public Class mclsTAX

        Public mdecTAXInData As Decimal             '税込額
        Public mdecTAXOutData As Decimal            '税抜額
        Public mintInType As Integer                '端数処理
        Public mintInKeta As Integer                '小数桁数
        Public mintTAX As Integer                   '税率（％）

        Public Sub subTAXIN()
            mdecTAXInData = fncRound(mdecTAXOutData * (100 + mintTAX) / 100)
        End Sub

        Public Sub subTAXOut()
            mdecTAXOutData = fncRound(mdecTAXInData * 100 / (100 + mintTAX))
        End Sub

        Private Function fncRound(ByVal decData As Decimal) As Decimal
            Dim decScale As Decimal = CDec(10 ^ mintInKeta)
            Select Case mintInType
                Case 1
                    Return Math.Round(decData * decScale, MidpointRounding.AwayFromZero) / decScale
                Case 2
                    Return Math.Sign(decData) * Math.Ceiling(Math.Abs(decData) * decScale) / decScale
                Case Else
                    Return Math.Truncate(decData * decScale) / decScale
            End Select
        End Function

    End Class

    ''' <summary>日付管理: held by modHS0910; no member of it is called.</summary>
    Public Class mCls日付管理
    End Class
End Namespace
