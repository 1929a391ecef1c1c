Namespace clsBUMON
    ''' <summary>部門マスタ: held by modHS0910; no member of it is called.</summary>
    Public Class mclsBUMON
    End Class
End Namespace
