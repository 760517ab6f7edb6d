Public Class FRM_Info

    Private Sub FRM_Info_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'change language
        language_change(FRM_Main.language, "INFO")

        ' Ask the meter for its device lines; Return_OPMInfo fills the labels
        Send_Device("$I")
    End Sub

    Private Sub Btn_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Close.Click
        Close()
    End Sub

    Private Sub FRM_Info_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' activate FRM Main
        FRM_Main.Enabled = True
    End Sub

End Class
