''' <summary>
''' The About box: the product's name, version and description.
''' </summary>
Public NotInheritable Class frmHelpAbout

    ''' <summary>
    ''' Every text comes from the assembly's attributes through My.Application.Info, so the box
    ''' changes with them.
    ''' </summary>
    Private Sub frmHelpAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = String.Format("About {0}", My.Application.Info.ProductName)
        LabelProductName.Text = My.Application.Info.ProductName
        LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        LabelCopyright.Text = My.Application.Info.Copyright
        TextBoxDescription.Text = My.Application.Info.Description
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
