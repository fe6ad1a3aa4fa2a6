Namespace My
    Partial Friend Class MyApplication
        ' The driver service is hosted beside the hidden main form, which keeps the UI thread.
        Private DriverHost As System.ServiceModel.ServiceHost

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New frmDummy
            DriverHost = New System.ServiceModel.ServiceHost(GetType(clsDriver))
            DriverHost.Open()
        End Sub

        Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            DriverHost.Close()
        End Sub
    End Class
End Namespace
