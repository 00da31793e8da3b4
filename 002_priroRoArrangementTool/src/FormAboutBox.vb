''' <summary>
''' バージョン情報: the program's name, version and banner.
''' </summary>
Public Class FormAboutBox

    ''' <summary>
    ''' Fills the window title, product name and version from the running assembly's information
    ''' each time the box opens, rather than from fixed label text.
    ''' </summary>
    Private Sub FormAboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With My.Application.Info
            Me.Text = .Title & "のバージョン情報"
            Me.LabelProductName.Text = .ProductName
            Me.LabelVersion.Text = "バージョン " & .Version.ToString()
        End With
        Me.LogoPictureBox.Image = My.Resources.priroRoArrangementTool_Banner
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
