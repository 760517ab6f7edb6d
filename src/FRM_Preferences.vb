''' <summary>
''' Shows and edits the measurement and display preferences held in shared fields on FRM_Main, and
''' saves them under the current user's registry key. Load fills the language list and copies each
''' FRM_Main value into its control. Key-press handlers limit typing to digits and a dot, and
''' lost-focus handlers clamp or reset what was typed. OK copies the accepted values back to
''' FRM_Main, writes them to the registry and calls FRM_Main.settings_init with flags saying whether
''' the language or the unit changed. Every close path re-enables FRM_Main through FormClosing.
''' </summary>
Public Class FRM_Preferences
    '=============================================================================================='
    '   Loading of Form preferences
    '   Initial values for Combo box
    '   Reading of values from memory
    '=============================================================================================='
    Private Sub FRM_Preferences_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '==================Initialize unit Name======================================================'
        MOD_Language.language_change(FRM_Main.language, "PREF")
        ' The positions 0, 1 and 2 must stay matched to the DE, EN and CN checks here and in
        ' BTN_set_OK_Click, because the code maps list index to language code by position alone.
        Combo_Language.Items.Insert(0, "Deutsch-DE")
        Combo_Language.Items.Insert(1, "English - EN")
        Combo_Language.Items.Insert(2, "Chinese - CN")

        '===================Initialize unit selection======================================================'
        If FRM_Main.language = "DE" Then
            ' If FRM_Main.language holds any other code, no item is selected (index -1), and OK
            ' then leaves the language unchanged.
            Combo_Language.SelectedIndex = 0
        End If

        If FRM_Main.language = "EN" Then
            Combo_Language.SelectedIndex = 1
        End If
        If FRM_Main.language = "CN" Then
            Combo_Language.SelectedIndex = 2
        End If
        '====================Load values from memory==========================================='

        Txt_repeat_xwidth.Text = FRM_Main.repeat_xwidth
        CHK_set_beginzero.Checked = FRM_Main.begin_zero


        txt_set_timedelay.Text = FRM_Main.time_delay
        txt_set_displaydelay.Text = FRM_Main.delay_display
        txt_set_average.Text = FRM_Main.average_samples
        txt_set_zero.Text = FRM_Main.Zero_samples
        ' Units 0 means watts and any other value means dBm. Begin-zero can only be edited in
        ' watts, which matches Pref_Radio_unit_dBm_CheckedChanged.
        If FRM_Main.Units = 0 Then
            Pref_Radio_unit_W.Checked = True
            CHK_set_beginzero.Enabled = True
        Else
            Pref_Radio_unit_dBm.Checked = True
            CHK_set_beginzero.Enabled = False
        End If
        '=====================================================================================
    End Sub
    '=============================================================================================='
    '   After closing the form
    '   Enable controls for main form
    '=============================================================================================='
    Private Sub frm_preferences_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Runs on every close, whether by Cancel, OK or the window's close box, so the main form
        ' is re-enabled in each case.
        FRM_Main.Enabled = True

    End Sub
    '=============================================================================================='
    '   Close form
    '=============================================================================================='
    Private Sub BTN_Set_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Set_Cancel.Click
        ' Drops edits made since opening. The lost-focus handlers may already have written
        ' time_delay, delay_display or X_repeat_width to the registry.
        Me.Close()
    End Sub

    '=============================================================================================='
    '   save values
    '   close form
    '   reinitialize main form with new set values
    '=============================================================================================='
    Private Sub BTN_set_OK_Click(sender As Object, e As EventArgs) Handles BTN_set_OK.Click
        ' These flags go to FRM_Main.settings_init, so it only redoes language or unit work when
        ' that setting actually changed.
        Dim reinitialize_window_language As Boolean = False
        Dim reinitialize_power_unit As Boolean = False

        '=====================Set values=================================================================================
        If Txt_repeat_xwidth.Text > "" And Txt_repeat_xwidth.Text > 0 Then FRM_Main.repeat_xwidth = Txt_repeat_xwidth.Text
        ' Each field is copied into FRM_Main only when it is non-empty and above zero; otherwise
        ' the main form keeps its old value. The comparison with 0 converts the text to a number
        ' under late binding, so "2.5" > 0 is true.
        If txt_set_timedelay.Text > "" And txt_set_timedelay.Text > 0 Then FRM_Main.time_delay = txt_set_timedelay.Text
        If txt_set_displaydelay.Text > "" And txt_set_displaydelay.Text > 0 Then FRM_Main.delay_display = txt_set_displaydelay.Text
        If txt_set_average.Text > "" And txt_set_average.Text > 0 Then FRM_Main.average_samples = txt_set_average.Text
        If txt_set_zero.Text > "" And txt_set_zero.Text > 0 Then FRM_Main.Zero_samples = txt_set_zero.Text

        FRM_Main.begin_zero = CHK_set_beginzero.Checked

        '=================set language========================================='
        If Combo_Language.SelectedIndex = 0 AndAlso FRM_Main.language <> "DE" Then
            ' The registry is written only when the chosen language differs from the current one.
            ' Pressing OK with the same language does no write and leaves the flag False.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "language", "DE")
            FRM_Main.language = "DE"
            reinitialize_window_language = True
        End If
        If Combo_Language.SelectedIndex = 1 AndAlso FRM_Main.language <> "EN" Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "language", "EN")

            FRM_Main.language = "EN"
            reinitialize_window_language = True
        End If
        If Combo_Language.SelectedIndex = 2 AndAlso FRM_Main.language <> "CN" Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "language", "CN")

            FRM_Main.language = "CN"
            reinitialize_window_language = True

        End If
        '===============================set unit============================================================'  
        If Pref_Radio_unit_W.Checked = True Then
            ' The unit flag is set only on a real change, but the unit is written to the registry
            ' on every OK.
            If FRM_Main.Units <> 0 Then
                FRM_Main.Units = 0
                reinitialize_power_unit = True
            End If

            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Units", 0)

        Else
            If FRM_Main.Units <> 1 Then
                FRM_Main.Units = 1
                reinitialize_power_unit = True
            End If

            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Units", 1)
        End If


        '=====================Set values in memory and reload form========================================================='
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "X_repeat_width", Txt_repeat_xwidth.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "beginn_zero", CHK_set_beginzero.Checked)

        ' These texts are stored as typed, whether or not the checks above copied them into
        ' FRM_Main.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "time_delay", txt_set_timedelay.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "delay_display", txt_set_displaydelay.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "averaging_samples", txt_set_average.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "zero_samples", txt_set_zero.Text)

        ' Must run before Me.Close so the main form is rebuilt with the new values. Closing then
        ' fires FormClosing, which re-enables the main form.
        FRM_Main.settings_init(reinitialize_window_language, reinitialize_power_unit)
        Me.Close()
    End Sub
    '============================ Check for number only ================================================================='

    Private Sub txt_set_timedelay_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txt_set_timedelay.KeyPress
        ' Backspace and '.' always pass. Any other key must be a digit, and the box may hold at
        ' most 6 characters, so typed digits stop at 7: with "1234567" a further "8" is dropped,
        ' but "." is still accepted.
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso (Not IsNumeric(e.KeyChar) Or Len(txt_set_timedelay.Text) > 6) Then
            e.Handled = True
        End If
    End Sub
    Private Sub Txt_repeat_xwidth_KeyPress1(sender As Object, e As KeyPressEventArgs) Handles Txt_repeat_xwidth.KeyPress
        ' Same filter as the time delay box, allowing at most 7 typed digits.
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso (Not IsNumeric(e.KeyChar) Or Len(Txt_repeat_xwidth.Text) > 6) Then
            e.Handled = True
        End If
    End Sub
    '==========================================================================================================================='

    '==========================================================================================================================='
    Private Sub txt_set_displaydelay_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txt_set_displaydelay.KeyPress
        ' Same 7-digit filter. The dot is never limited, so the text can still hold several dots;
        ' the lost-focus handler catches that case.
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso (Not IsNumeric(e.KeyChar) Or Len(txt_set_displaydelay.Text) > 6) Then
            e.Handled = True
        End If
    End Sub
    '==========================================================================================================================='

    Private Sub txt_set_timedelay_LostFocus(sender As Object, e As EventArgs) Handles txt_set_timedelay.LostFocus
        On Error GoTo err_handler
        ' Comparing the text with the minimum converts it to a number. Text that cannot convert,
        ' such as "" or "1.2.", jumps to err_handler. A value below the minimum is raised to it.
        If txt_set_timedelay.Text < FRM_Main.min_sampling_rate Then txt_set_timedelay.Text = FRM_Main.min_sampling_rate

        ' Saved to the registry as soon as the box loses focus, before OK or Cancel is pressed.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "time_delay", txt_set_timedelay.Text)

        Exit Sub
err_handler:
        ' After a conversion error the box gets the graph default, and nothing is written to the
        ' registry.
        txt_set_timedelay.Text = FRM_Main.default_samplingrate_graph
    End Sub

    Private Sub txt_set_displaydelay_LostFocus(sender As Object, e As EventArgs) Handles txt_set_displaydelay.LostFocus
        On Error GoTo err_handler
        ' Same clamp as the time delay, using the same minimum. Unconvertible text falls back to
        ' the LCD default instead of the graph default.
        If txt_set_displaydelay.Text < FRM_Main.min_sampling_rate Then txt_set_displaydelay.Text = FRM_Main.min_sampling_rate


        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "delay_display", txt_set_displaydelay.Text)


        Exit Sub
err_handler:
        txt_set_displaydelay.Text = FRM_Main.default_samplingrate_LCD
    End Sub

    Private Sub Txt_repeat_xwidth_LostFocus(sender As Object, e As EventArgs) Handles Txt_repeat_xwidth.LostFocus
        On Error GoTo err_handler
        ' A width below min_graph_width is raised to it. Unconvertible text falls to
        ' default_graph_width, and on that path the registry write is skipped.
        If Txt_repeat_xwidth.Text < FRM_Main.min_graph_width Then Txt_repeat_xwidth.Text = FRM_Main.min_graph_width

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "X_repeat_width", Txt_repeat_xwidth.Text)

        Exit Sub
err_handler:
        Txt_repeat_xwidth.Text = FRM_Main.default_graph_width
    End Sub
    '==========================================================================================================================='
    Private Sub txt_set_average_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txt_set_average.KeyPress
        ' A limit of more than 3 characters allows at most 4 typed digits for sample counts.
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso (Not IsNumeric(e.KeyChar) Or Len(txt_set_average.Text) > 3) Then
            e.Handled = True
        End If
    End Sub
    Private Sub txt_set_average_LostFocus(sender As Object, e As EventArgs) Handles txt_set_average.LostFocus
        ' A sample count must be at least 2, so empty, non-numeric, or 1-or-less text becomes "2".
        ' CInt rounds first, so "1.4" becomes 1 and is reset, while "1.6" rounds to 2 and is kept
        ' as typed.
        If txt_set_average.Text = "" Then
            txt_set_average.Text = "2"
        ElseIf Not IsNumeric(txt_set_average.Text) OrElse CInt(txt_set_average.Text) <= 1 Then
            txt_set_average.Text = "2"
        End If
    End Sub


    ''' <summary>
    ''' Same rule as averaging, applied to zero samples. Neither count reaches the registry until
    ''' OK.
    ''' </summary>
    Private Sub txt_set_zero_LostFocus(sender As Object, e As EventArgs) Handles txt_set_zero.LostFocus
        If txt_set_zero.Text = "" Then
            txt_set_zero.Text = "2"
        ElseIf Not IsNumeric(txt_set_zero.Text) OrElse CInt(txt_set_zero.Text) <= 1 Then
            txt_set_zero.Text = "2"
        End If
    End Sub

    Private Sub txt_set_zero_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txt_set_zero.KeyPress

        ' Same 4-digit filter as the averaging box.
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso (Not IsNumeric(e.KeyChar) Or Len(txt_set_zero.Text) > 3) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only the dBm button's event is handled. Choosing W unchecks dBm, which also fires this
    ''' handler and re-enables begin-zero.
    ''' </summary>
    Private Sub Pref_Radio_unit_dBm_CheckedChanged(sender As Object, e As EventArgs) Handles Pref_Radio_unit_dBm.CheckedChanged
        If Pref_Radio_unit_dBm.Checked = True Then
            CHK_set_beginzero.Enabled = False
        Else
            CHK_set_beginzero.Enabled = True
        End If
    End Sub
End Class
