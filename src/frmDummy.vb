Public Class frmDummy

    ''' <summary>
    ''' Construct on the UI thread; creating the form installs the captured context.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        modMain.SyncContext = System.Threading.SynchronizationContext.Current
    End Sub

End Class
