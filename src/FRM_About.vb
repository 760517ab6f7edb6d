Public Class FRM_About

    Private Sub FRM_About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Lbl_Title.Text = My.Application.Info.Title
        Lbl_Version.Text = "Version " & My.Application.Info.Version.ToString()
        Lbl_Copyright.Text = My.Application.Info.Copyright
    End Sub

    Private Sub Btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_OK.Click
        Close()
    End Sub

    ''' <summary>
    ''' Runs on every close, whether by the OK button or the title bar, so the main form is enabled
    ''' again however this window ends.
    ''' </summary>
    Private Sub FRM_About_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' activate FRM Main
        FRM_Main.Enabled = True
    End Sub

End Class
