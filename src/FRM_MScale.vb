Public Class FRM_MScale

    Private Sub Btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_OK.Click
        ' With either box empty or holding no number, such as a lone dot, the scale is left
        ' unchanged, but the dialog still closes. The typed dot is the decimal mark in any culture.
        If IsNumeric(Txt_MScale_Max.Text) And IsNumeric(Txt_MScale_Min.Text) Then
            Dim max_value As Double = FRM_Main.double_parser(Txt_MScale_Max.Text)
            Dim min_value As Double = FRM_Main.double_parser(Txt_MScale_Min.Text)
            ' Equal bounds are ignored and reversed bounds are swapped, so Min ends below Max.
            If max_value <> min_value Then
                If min_value > max_value Then
                    Dim help_value As Double = min_value
                    min_value = max_value
                    max_value = help_value
                End If
                ' The axis is in nW: nW gives 1, µW 1000 and mW 1,000,000, so 2.5 µW becomes 2500.
                Dim value_selected As Integer = Math.Pow(1000, Combo_MScale.SelectedIndex)
                FRM_Main.zg1.GraphPane.YAxis.Scale.Max = max_value * value_selected
                FRM_Main.zg1.GraphPane.YAxis.Scale.Min = min_value * value_selected
                FRM_Main.zg1.AxisChange()
                FRM_Main.context_menue_manuellscale = True
                FRM_Main.context_menue_autoscale = False
            End If
        End If
        Close()
    End Sub

    Private Sub Txt_MScale_Min_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_MScale_Min.KeyPress
        ' verify the input characters
        If (e.KeyChar <> ControlChars.Back) AndAlso (e.KeyChar <> "."c) AndAlso _
        ((Not (IsNumeric(e.KeyChar))) Or (Len(Txt_MScale_Min.Text) > 5)) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on every close, including Close() after OK.
    ''' </summary>
    Private Sub FRM_MScale_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' activate FRM Main
        FRM_Main.Enabled = True

    End Sub

    Private Sub FRM_MScale_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'change language
        language_change(FRM_Main.language, "MSCALE")

        ' Initialize Combo Box to nW
        Combo_MScale.SelectedIndex = 0

    End Sub

    Private Sub Txt_MScale_Max_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_MScale_Max.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Btn_OK_Click(Me, Nothing)
        End If

        ' verify the input characters
        If (e.KeyChar <> ControlChars.Back) AndAlso (e.KeyChar <> "."c) AndAlso _
        ((Not (IsNumeric(e.KeyChar))) Or (Len(Txt_MScale_Max.Text) > 5)) Then
            e.Handled = True
        End If
    End Sub
End Class
