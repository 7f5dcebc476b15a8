Public Class frmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Version comes from the running application's assembly version information.
        lblVersion.Text = "Version: " & Application.ProductVersion
    End Sub

End Class
