' Runs the main form's filter menu, wavelength and sampling-delay boxes, and averaging and
' auto-zero buttons. Each filter menu entry keeps its state as a flag in Filter_array, with one
' row acting as a No Filter flag that must stay consistent with rows 1 to 5. The wavelength box is
' normalized on Leave (clamped, rounded and padded). Only TextChanged, once the text has exactly
' four characters, sends the wavelength and stores it in the registry, so Leave's edits reach the
' device through that event. The delay box feeds time_delay and the acquisition timer in the same
' way, and a blink timer animates the auto-zero icon while auto-zero is pending.
Imports System.Threading
Imports ZedGraph
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    'global declarations

    Public Delegate Sub setcallback_Buff_error(ByVal err As Integer)
    Public Delegate Sub setcallback_Conn(ByVal LED As Integer, ByVal Status As Integer)
    Public Delegate Sub setcallback_measure(ByVal strLoggerBuffer As String)

    ''' <summary>
    ''' Toggles Filter_array(1, 0) between 1 and 0 and mirrors it in the menu check mark. Row 0 is
    ''' the No Filter flag and rows 1 to 5 are the single filter flags; the handlers for filters 2
    ''' to 5 repeat this logic with their own row.
    ''' </summary>
    Private Sub Filter1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter1ToolStripMenuItem.Click
        If Filter_array(1, 0) = 1 Then              ' toggle filter
            Filter_array(1, 0) = 0                  ' this filter is off
            Filter1ToolStripMenuItem.Checked = False
            ' The AND over rows 1 to 5 is true only when no single filter is left on. For example,
            ' switching filter 1 off while filter 3 is on leaves No Filter cleared, but switching
            ' it off as the last one selects No Filter.
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                ' If all filter goes off, No Filter will be default 
                Filter_array(0, 0) = 1
                                                    ' No Filter is default
                NoFilterToolStripMenuItem.Checked = True
            End If
        Else                                        ' NO Filter is active
            ' Turning a filter on clears No Filter, so after this branch No Filter and a single
            ' filter are not both flagged.
            Filter_array(1, 0) = 1                              ' this Filter is active
            Filter1ToolStripMenuItem.Checked = True
            Filter_array(0, 0) = 0                              ' No Filter is off
            NoFilterToolStripMenuItem.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' No Filter is not a toggle: clicking it again keeps it selected and forces every single
    ''' filter flag and check mark off.
    ''' </summary>
    Private Sub NoFilterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoFilterToolStripMenuItem.Click
        Filter_array(0, 0) = 1                  ' No Filter  active
        Filter_array(1, 0) = 0                  ' all other filters are off
        Filter_array(2, 0) = 0
        Filter_array(3, 0) = 0
        Filter_array(4, 0) = 0
        Filter_array(5, 0) = 0
        NoFilterToolStripMenuItem.Checked = True
        Filter1ToolStripMenuItem.Checked = False
        Filter2ToolStripMenuItem.Checked = False
        Filter3ToolStripMenuItem.Checked = False
        Filter4ToolStripMenuItem.Checked = False
        Filter5ToolStripMenuItem.Checked = False
    End Sub

    ''' <summary>
    ''' Setting Checked from the Click handlers or from No Filter raises this event when the value
    ''' changes, which re-runs check_minmax_wavelenth; filters 3, 4 and 5 have the same hook.
    ''' </summary>
    Private Sub Filter2ToolStripMenuItem_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Filter2ToolStripMenuItem.CheckStateChanged
        check_minmax_wavelenth()
    End Sub

    Private Sub Filter2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter2ToolStripMenuItem.Click
        If Filter_array(2, 0) = 1 Then              ' toggle filter
            Filter_array(2, 0) = 0                  ' this filter is off
            Filter2ToolStripMenuItem.Checked = False
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                ' If all filter goes off, No Filter will be default 
                Filter_array(0, 0) = 1
                ' No Filter is default
                NoFilterToolStripMenuItem.Checked = True
            End If
        Else                                        ' NO Filter is active
            Filter_array(2, 0) = 1                              ' this Filter is active
            Filter2ToolStripMenuItem.Checked = True
            Filter_array(0, 0) = 0                              ' No Filter is off
            NoFilterToolStripMenuItem.Checked = False
        End If
    End Sub

    Private Sub Filter3ToolStripMenuItem_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Filter3ToolStripMenuItem.CheckStateChanged
        check_minmax_wavelenth()
    End Sub

    Private Sub Filter3ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter3ToolStripMenuItem.Click
        If Filter_array(3, 0) = 1 Then              ' toggle filter
            Filter_array(3, 0) = 0                  ' this filter is off
            Filter3ToolStripMenuItem.Checked = False
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                ' If all filter goes off, No Filter will be default 
                Filter_array(0, 0) = 1
                ' No Filter is default
                NoFilterToolStripMenuItem.Checked = True
            End If
        Else                                        ' NO Filter is active
            Filter_array(3, 0) = 1                              ' this Filter is active
            Filter3ToolStripMenuItem.Checked = True
            Filter_array(0, 0) = 0                              ' No Filter is off
            NoFilterToolStripMenuItem.Checked = False
        End If
    End Sub

    Private Sub Filter4ToolStripMenuItem_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Filter4ToolStripMenuItem.CheckStateChanged
        check_minmax_wavelenth()
    End Sub

    Private Sub Filter4ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter4ToolStripMenuItem.Click
        If Filter_array(4, 0) = 1 Then              ' toggle filter
            Filter_array(4, 0) = 0                  ' this filter is off
            Filter4ToolStripMenuItem.Checked = False
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                ' If all filter goes off, No Filter will be default 
                Filter_array(0, 0) = 1
                ' No Filter is default
                NoFilterToolStripMenuItem.Checked = True
            End If
        Else                                        ' NO Filter is active
            Filter_array(4, 0) = 1                              ' this Filter is active
            Filter4ToolStripMenuItem.Checked = True
            Filter_array(0, 0) = 0                              ' No Filter is off
            NoFilterToolStripMenuItem.Checked = False
        End If
    End Sub

    Private Sub Filter5ToolStripMenuItem_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Filter5ToolStripMenuItem.CheckStateChanged
        check_minmax_wavelenth()
    End Sub

    Private Sub Filter5ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter5ToolStripMenuItem.Click
        If Filter_array(5, 0) = 1 Then              ' toggle filter
            Filter_array(5, 0) = 0                  ' this filter is off
            Filter5ToolStripMenuItem.Checked = False
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                ' If all filter goes off, No Filter will be default 
                Filter_array(0, 0) = 1
                ' No Filter is default
                NoFilterToolStripMenuItem.Checked = True
            End If
        Else                                        ' NO Filter is active 
            Filter_array(5, 0) = 1                              ' this Filter is active
            Filter5ToolStripMenuItem.Checked = True
            Filter_array(0, 0) = 0                              ' No Filter is off
            NoFilterToolStripMenuItem.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Removes filter 1 from the menu by hiding both its entry and this companion entry, then
    ''' clears its flag. Because the check mark is read after the flag is cleared, the all-off test
    ''' already counts filter 1 as off. No Filter is selected only if filter 1 was checked and no
    ''' other filter remains on. Filters 2 to 5 follow the same steps.
    ''' </summary>
    Private Sub Filter1ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter1ToolStripMenuItem1.Click
        Filter1ToolStripMenuItem.Visible = False
        Filter1ToolStripMenuItem1.Visible = False
        Filter_array(1, 0) = 0
        If Filter1ToolStripMenuItem.Checked = True Then
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                Filter_array(0, 0) = 1
                NoFilterToolStripMenuItem.Checked = True
            End If
        End If
    End Sub

    Private Sub Filter2ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter2ToolStripMenuItem1.Click
        Filter2ToolStripMenuItem.Visible = False
        Filter2ToolStripMenuItem1.Visible = False
        Filter_array(2, 0) = 0
        If Filter2ToolStripMenuItem.Checked = True Then
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                Filter_array(0, 0) = 1
                NoFilterToolStripMenuItem.Checked = True
            End If
        End If
    End Sub

    Private Sub Filter3ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter3ToolStripMenuItem1.Click
        Filter3ToolStripMenuItem.Visible = False
        Filter3ToolStripMenuItem1.Visible = False
        Filter_array(3, 0) = 0
        If Filter3ToolStripMenuItem.Checked = True Then
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                Filter_array(0, 0) = 1
                NoFilterToolStripMenuItem.Checked = True
            End If
        End If
    End Sub

    Private Sub Filter4ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter4ToolStripMenuItem1.Click
        Filter4ToolStripMenuItem.Visible = False
        Filter4ToolStripMenuItem1.Visible = False
        Filter_array(4, 0) = 0
        If Filter4ToolStripMenuItem.Checked = True Then
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                Filter_array(0, 0) = 1
                NoFilterToolStripMenuItem.Checked = True
            End If
        End If
    End Sub

    Private Sub Filter5ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter5ToolStripMenuItem1.Click
        Filter5ToolStripMenuItem.Visible = False
        Filter5ToolStripMenuItem1.Visible = False
        Filter_array(5, 0) = 0
        If Filter5ToolStripMenuItem.Checked = True Then
            If Filter_array(1, 0) = 0 And Filter_array(2, 0) = 0 And Filter_array(3, 0) = 0 And Filter_array(4, 0) = 0 And Filter_array(5, 0) = 0 Then
                Filter_array(0, 0) = 1
                NoFilterToolStripMenuItem.Checked = True
            End If
        End If
    End Sub

    Private Sub ToolStripTextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ToolStripTextBox1.KeyPress
        '	Input must be number, Enter applies the value
        If Not e.KeyChar = ControlChars.Back Then
            ' Enter applies the value at once by running the Leave checks. It is then
            ' swallowed below like any other non-digit key.
            If e.KeyChar = ControlChars.Cr Then
                ToolStripTextBox1_Leave(Me, Nothing)
            End If
            ' Keys other than Backspace reach the box only if IsNumeric accepts them, which
            ' keeps letters out.
            If Not IsNumeric(e.KeyChar) Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Normalizes the wavelength text in a fixed order: raise to the lower limit, cap at the upper
    ''' limit, round to tens, pad to four digits. Empty text counts as below the minimum. Error
    ''' message 7 or 8 reports which limit was applied.
    ''' </summary>
    Public Sub ToolStripTextBox1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripTextBox1.Leave
        If ToolStripTextBox1.Text = "" OrElse CInt(ToolStripTextBox1.Text) < min_wavelength Then   ' check limits
            ToolStripTextBox1.Text = min_wavelength
            ERROR_Messages(language, 7)
        End If

        If CInt(ToolStripTextBox1.Text) > max_wavelength Then   ' check limits
            ToolStripTextBox1.Text = max_wavelength
            ERROR_Messages(language, 8)
        End If

        If Len(ToolStripTextBox1.Text) >= 3 Then
            ' Texts of three or more characters are rounded to the nearest multiple of ten, with
            ' halves away from zero. For example, 1554 gives 155.4, then 155, then 1550, while
            ' 1555 gives 155.5, then 156, then 1560. Shorter texts stay unrounded.
            ToolStripTextBox1.Text = Math.Round(CInt(ToolStripTextBox1.Text) / 10, 0, MidpointRounding.AwayFromZero) * 10
        End If

        If Len(ToolStripTextBox1.Text) = 3 Then
            ' Padding a three-digit value, for example 850 to 0850, makes the text four characters
            ' long. That assignment raises TextChanged, which is where the wavelength is actually
            ' sent and stored.
            ToolStripTextBox1.Text = "0" + ToolStripTextBox1.Text
        End If
    End Sub

    ''' <summary>
    ''' Fires on every keystroke, so nothing is sent until exactly four characters are present; a
    ''' partial entry such as 15 does nothing. The limit checks here are skipped while the matching
    ''' limit is 0 or less.
    ''' </summary>
    Private Sub ToolStripTextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripTextBox1.TextChanged
        ' the textbox string has 4 characters

        If Len(ToolStripTextBox1.Text) = 4 Then
            If CInt(ToolStripTextBox1.Text) < min_wavelength And min_wavelength > 0 Then   ' check limits
                ' Assigning the limit raises TextChanged again from inside this handler. If the
                ' limit has four characters, the nested call sends and stores it before this call
                ' continues.
                ToolStripTextBox1.Text = min_wavelength
                ERROR_Messages(language, 9)
            End If
            If CInt(ToolStripTextBox1.Text) > max_wavelength And max_wavelength > 0 Then   ' check limits
                ToolStripTextBox1.Text = max_wavelength
                ERROR_Messages(language, 10)
            End If

            ' The value is sent first and then written as Lambda under the application's key in
            ' HKEY_CURRENT_USER, so the stored wavelength follows what was last sent.
            Send_Wavelength(ToolStripTextBox1.Text)   ' Change Wavelength only if the string has 4 characters
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Lambda", ToolStripTextBox1.Text)        ' store new wavelength
        End If
    End Sub

    ''' <summary>
    ''' Only digits and Backspace reach this box; unlike the wavelength box, Enter does not apply
    ''' the value here.
    ''' </summary>
    Private Sub ToolStripTextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ToolStripTextBox2.KeyPress
        'Input must be number
        If Not e.KeyChar = ControlChars.Back Then
            If Not IsNumeric(e.KeyChar) Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' On leaving, an empty box or a value below min_sampling_rate is replaced by
    ''' min_sampling_rate. There is no upper limit, so large values are kept.
    ''' </summary>
    Private Sub ToolStripTextBox2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripTextBox2.Leave
        If ToolStripTextBox2.Text = "" OrElse CInt(ToolStripTextBox2.Text) < min_sampling_rate Then
            ToolStripTextBox2.Text = min_sampling_rate
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "time_delay", ToolStripTextBox2.Text)        ' store new acq_delay
        End If
    End Sub

    ''' <summary>
    ''' time_delay is derived on every edit. Empty text or 0 falls back to min_sampling_rate, and
    ''' anything else is taken as typed, so 250 gives 250. A value between 1 and min_sampling_rate
    ''' is accepted here and raised only when the box is left.
    ''' </summary>
    Private Sub ToolStripTextBox2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripTextBox2.TextChanged
        If ToolStripTextBox2.Text = "" Then
            time_delay = min_sampling_rate
        ElseIf CInt(ToolStripTextBox2.Text) <= 0 Then
            time_delay = min_sampling_rate
        Else
            time_delay = ToolStripTextBox2.Text
        End If

        ' The timer interval and redraw interval change only while the graph zg1 is visible;
        ' otherwise only time_delay is updated.
        If zg1.Visible = True Then
            MOD_Timer.Interval = time_delay
            set_redraw_interval()
        End If
        ' The raw text is stored even when it is empty in mid-edit. If Leave then substitutes the
        ' minimum, this handler runs again and stores that value instead.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "time_delay", ToolStripTextBox2.Text)        ' store new acq_delay
    End Sub

    ''' <summary>
    ''' Toggles averaging_mode and its icon. acquisition_init is set to 1 only on the switch to on.
    ''' </summary>
    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        If averaging_mode = True Then    ' switch averaging_mode on and off
            averaging_mode = False
            ToolStripButton8.Image = My.Resources.Average_off
        Else
            averaging_mode = True
            acquisition_init = 1
            ToolStripButton8.Image = My.Resources.Average_on
        End If
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        If AutoZero = True Then
            AutoZero = False
            ToolStripButton9.Image = My.Resources.Zero_OFF
        Else
            AutoZero = True
            ' Switching auto-zero on sets AutoZeroCounter to Zero_samples + 1 and sizes
            ' AutoZeroArray to Zero_samples + 1 elements, indices 0 to Zero_samples. Array.Resize
            ' keeps existing elements up to the new length. For example, Zero_samples = 10 gives a
            ' counter of 11 and an 11-element array.
            AutoZeroCounter = Zero_samples + 1
            Array.Resize(AutoZeroArray, Zero_samples + 1)
            ToolStripButton9.Image = My.Resources.Zero_ON
            ' Starts the blink timer; from now on the icon is driven by Zero_Blinking_Tick rather
            ' than left as Zero_ON.
            Zero_Blinking.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Each tick flips the auto-zero icon between on and off while AutoZeroCounter is above zero;
    ''' this handler never changes the counter. Once the counter is 0 or less, the icon stays on and
    ''' the timer stops. If auto-zero has been switched off, the icon shows off and the timer stops
    ''' as well.
    ''' </summary>
    Private Sub Zero_Blinking_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zero_Blinking.Tick
        If AutoZero = True Then
            If AutoZeroCounter > 0 Then
                If Not AutoZeroBlink Then
                    AutoZeroBlink = True
                    ToolStripButton9.Image = My.Resources.Zero_ON
                Else
                    AutoZeroBlink = False
                    ToolStripButton9.Image = My.Resources.Zero_OFF
                End If
            Else
                ToolStripButton9.Image = My.Resources.Zero_ON
                Zero_Blinking.Enabled = False
            End If
        Else
            ToolStripButton9.Image = My.Resources.Zero_OFF
            Zero_Blinking.Enabled = False
        End If
    End Sub

End Class
