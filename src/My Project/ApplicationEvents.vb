Namespace My
    Partial Friend Class MyApplication
        ' コマンドラインでの実行: with an argument, ImportForm runs AutoExecute once it is shown.
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            gblnAutoExecute = e.CommandLine.Count > 0
        End Sub
    End Class
End Namespace
