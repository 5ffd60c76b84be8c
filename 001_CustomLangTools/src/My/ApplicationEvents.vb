Namespace My
    Partial Friend Class MyApplication
        ' An exception thrown in a handler of the program's windows is shown in FError.
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            AddHandler System.Windows.Forms.Application.ThreadException, AddressOf ShowError
        End Sub

        Friend Shared Sub ShowError(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
            Dim dlg As New FError
            dlg.Apri(e)
        End Sub
    End Class
End Namespace
