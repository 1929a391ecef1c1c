Namespace clsSYOHN
    ''' <summary>商品マスタ: held by modHS0910; no member of it is called.</summary>
    Public Class mclsSYOHN
    End Class
End Namespace
