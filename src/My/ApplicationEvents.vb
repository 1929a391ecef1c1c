Namespace My

    ' MyApplication のイベント: Startup はメイン フォームが作成される前に発生します。
    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Runs sub初期設定 on HS0910.ini in the executable's folder, before the main form is
            ' created.
            sub初期設定(IO.Path.Combine(My.Application.Info.DirectoryPath, "HS0910.ini"))
        End Sub

    End Class
End Namespace
