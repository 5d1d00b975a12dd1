''' <summary>
''' Shows the program's title and version; OK closes it.
''' </summary>
Public Class formAbout

    Private Sub formAbout_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.lblTitle.Text = My.Application.Info.Title
        Me.lblVersion.Text = "Version " & My.Application.Info.Version.ToString
    End Sub

End Class
