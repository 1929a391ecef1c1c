Namespace Frm買掛売掛明細
    ''' <summary>買掛売掛明細の画面: held by modHS0910; no member of it is called.</summary>
    Public Class mFrm買掛売掛明細
        Inherits Form
    End Class
End Namespace
