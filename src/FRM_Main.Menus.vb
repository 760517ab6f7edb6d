' Handles the main window's menus and toolbar. Loading a TZA file parses semicolon-separated
' values into the first curve of zg1 and derives the Y-axis unit from the computed scale
' magnitude. Loading an FLT file claims one of five rows of Filter_array, after which
' check_minmax_wavelenth narrows min_wavelength and max_wavelength to the overlap of the active
' filters. Acquisition commands set Modus_repeat, Modus_scroll, acquisition_init and timer_active
' and call Graph_clear, which itself reads Modus_repeat, so the order of those steps matters.
' grey_out switches command availability among three states, and the gain and other device items
' pass short command strings to Send_Device.
Imports System.IO
Imports ZedGraph

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Replaces the first curve's points with the values of a TZA file. After four header lines,
    ''' each field ending in ';' becomes a point whose x is the field's position, counting empty
    ''' fields too: "1,5;;2,0;" gives (0, 1.5) and (2, 2.0). Text after the last ';' is not added,
    ''' because on the final pass InStr finds no ';'.
    ''' </summary>
    Private Sub ÖffnenToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ÖffnenToolStripMenuItem.Click


        ' From here on any exception jumps to label 99 instead of leaving the handler. Examples
        ' are CurveList(0) on a pane without curves, or CDbl on a non-numeric field.
        On Error GoTo 99

        Dim file_read As New OpenFileDialog
        Dim curve As CurveItem
        Dim kk As Integer
        Dim k As Integer
        Dim points As IPointListEdit
        Dim ss As String
        Dim semicolon_position As Integer
        Dim file_stream As StreamReader


        ' Only curve 0 is filled, and Graph_clear below empties the same curve.
        curve = zg1.GraphPane.CurveList(0)
        If curve Is Nothing Then Return

        ' Get the PointPairList
        points = curve.Points
        If points Is Nothing Then Return

        ' FilterIndex is 1-based, so the TZA filter is preselected; RestoreDirectory puts the
        ' working directory back after the dialog closes.
        file_read.Filter = "TZA files (*.TZA)|*.TZA|All files (*.*)|*.*"
        file_read.FilterIndex = 1
        file_read.RestoreDirectory = True


        If file_read.ShowDialog() = DialogResult.OK Then

            ' The second argument False turns off byte-order-mark detection, so the file is read
            ' with the default UTF-8 encoding.
            file_stream = New StreamReader(file_read.FileName, False)


            If Not (file_stream Is Nothing) And Not (points Is Nothing) Then
                ' Graph_clear empties curve 0, so the file replaces the shown data rather than
                ' adding to it. In repeat mode it also resets the x-axis, which the scale code
                ' below may widen again.
                Graph_clear()

                ' The first four lines are read and discarded as a header. A file with four or
                ' fewer lines leaves ReadToEnd an empty string and therefore gives no points.
                For kk = 0 To 3
                    ss = file_stream.ReadLine
                Next kk

                ss = file_stream.ReadToEnd

                ' StringCount returns the number of ';', so the loop makes one pass per field plus
                ' one; the extra pass finds no ';' and only keeps the leftover text. k is the x
                ' value of each point.
                For k = 0 To StringCount(ss, ";", StringComparison.Ordinal)

                    semicolon_position = InStr(ss, ";")

                    ' A position of 1 means an empty field and 0 means no ';' is left. Neither
                    ' adds a point, but k still advances, leaving a gap in x.
                    If semicolon_position > 1 Then

                        ' double_parser accepts ',' or '.' as the decimal mark, so "1,5" and "1.5"
                        ' both give 1.5.
                        points.Add(k, double_parser(Microsoft.VisualBasic.Left(ss, semicolon_position - 1)))

                    End If
                    ' Drops the field just read, or an empty one, and its ';'. For "1,5;2,0;"
                    ' semicolon_position is 4 and the remaining text is the last 4 characters, "2,0;".
                    ss = Microsoft.VisualBasic.Right(ss, Len(ss) - semicolon_position)

                Next

                file_stream.Dispose()
                file_stream.Close()

                Dim graphXmax As Double

                ' Mache x-Achse so lang wie ganze Kurve
                graphXmax = points.Count + 1
                ' Mach Anfangswerte so wie bei den anderen Grafiken
                With zg1.GraphPane.XAxis.Scale
                    ' The axis is widened only when the data reaches into the last major step.
                    ' With Max 100 and MajorStep 10, 120 points give graphXmax 121, which exceeds
                    ' 90, so Max becomes 131 and Min 0. By contrast, 50 points give 51 and leave
                    ' the scale as it is.
                    If graphXmax > .Max - .MajorStep Then
                        .Max = .MajorStep + graphXmax
                        .Min = 0
                    End If
                End With

                ' AxisChange must run before the title code, because it recomputes the Y scale,
                ' including the Scale.Mag that the Select Case reads.
                zg1.AxisChange()

                ' IsOmitMag hides ZedGraph's own power-of-ten note on the axis title, so the
                ' magnitude is expressed through the unit prefix instead.
                zg1.GraphPane.YAxis.Title.IsOmitMag = True
                ' With Units 0, the title's last two characters are taken as the unit and replaced
                ' according to Scale.Mag, which treats unscaled values as nanowatts. Mag 6 means
                ' values are shown divided by 10^6, so a title ending in "nW" becomes one ending
                ' in "mW". The rest of the title survives only if it ends in a two-character unit.
                ' A Mag outside 0 to 12 in steps of 3 leaves the title unchanged.
                If Units = 0 Then

                    Select Case zg1.GraphPane.YAxis.Scale.Mag

                        Case 0
                            zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & "nW"

                        Case 3
                            zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & "µW"

                        Case 6
                            zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & "mW"

                        Case 9
                            ' The leading space keeps the unit two characters wide, so the next
                            ' load can again cut exactly two characters.
                            zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & " W"

                        Case 12
                            zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & "kW"
                    End Select
                Else
                    ' Any other Units value sets a fixed title that takes no prefix from the
                    ' magnitude.
                    zg1.GraphPane.YAxis.Title.Text = "dBm"
                End If
                zg1.Invalidate()
            End If
        End If
        ' Keeps the normal path from falling through into the error handler below.
        Exit Sub

99:     If Not (file_stream Is Nothing) Then file_stream.Close()
        ' Reached only through On Error. ERROR_Messages gets the current language and message
        ' number 2, the same number the filter loader uses for a file it cannot read.
        ERROR_Messages(language, 2)

    End Sub

    ''' <summary>
    ''' Loads a filter file into the first free row of Filter_array, rows 1 to 5, where column 0
    ''' marks a row as in use. The file's first line is the name shown on the two menu items of that
    ''' slot, and every further line is parsed as a number into the following columns. The new
    ''' filter is checked, and the wavelength range is then recomputed by check_minmax_wavelenth.
    ''' </summary>
    Private Sub LoadFilterToolStripMenuItem_Click(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                             Handles LoadFilterToolStripMenuItem.Click

        On Error GoTo 99

        Dim file_read As New OpenFileDialog
        Dim temp_name As String
        Dim temp_string As String
        Dim k As Integer
        Dim file_stream As StreamReader

        temp_name = ""
        temp_string = ""
        file_read.Filter = "FLT files (*.FLT)|*.FLT|All files (*.*)|*.*"
        file_read.FilterIndex = 1
        file_read.RestoreDirectory = True

        If file_read.ShowDialog() = DialogResult.OK Then
            ' 7 marks that no free row was found. The loop stops at the first row whose column 0
            ' is 0, so with rows 1 and 3 free, row 1 is taken.
            Filter_counter = 7
            For k = 1 To 5
                If Filter_array(k, 0) = 0 Then
                    Filter_counter = k
                    Exit For
                End If
            Next

            ' All five rows are in use, so label 98 shows message 4 and nothing is read.
            If Filter_counter = 7 Then
                GoTo 98
            End If

            file_stream = New StreamReader(file_read.FileName, False)
            k = 0
            ' Column 0 stays 0 while reading, so a refused file leaves the slot free; the Select Case
            ' below marks it as taken. Columns 1 and 2 hold the lowest and highest wavelength that
            ' check_minmax_wavelenth uses.
            Do
                ' Do...Loop Until reads at least one line before checking EndOfStream, and k ends
                ' as the number of lines read.
                temp_string = file_stream.ReadLine
                If k = 0 Then
                    temp_name = temp_string
                    Filter_array(Filter_counter, k) = 0
                Else
                    Filter_array(Filter_counter, k) = double_parser(temp_string)
                End If
                k = k + 1
            Loop Until file_stream.EndOfStream

            ' The line count must match the range in columns 1 and 2: one name line, two limit
            ' lines and one value per step of 10 from the lower to the upper limit. With 400 and
            ' 1100 the expected count is 700 / 10 + 4 = 74 lines. A mismatch goes to label 99,
            ' which closes the file and reports it.
            If k <> CInt((Filter_array(Filter_counter, 2) - Filter_array(Filter_counter, 1)) / 10) + 4 Then
                GoTo 99
            End If

            file_stream.Dispose()
            file_stream.Close()

            ' Loading a filter clears the no-filter state: its menu item is unchecked and row 0's
            ' flag is set to 0.
            NoFilterToolStripMenuItem.Checked = False
            Filter_array(0, 0) = 0

            ' Only here does column 0 become 1, so a file rejected above never claims its row.
            ' Each case names and shows both menu items of its slot and checks the first one.
            Select Case Filter_counter
                Case 1
                    Filter_array(1, 0) = 1
                    Filter1ToolStripMenuItem.Text = temp_name
                    Filter1ToolStripMenuItem1.Text = temp_name
                    Filter1ToolStripMenuItem.Visible = True
                    Filter1ToolStripMenuItem1.Visible = True
                    ' For slot 1, this change of Checked also raises CheckStateChanged, whose
                    ' handler at the end of this file calls check_minmax_wavelenth before the call
                    ' below repeats it.
                    Filter1ToolStripMenuItem.Checked = True

                Case 2
                    Filter_array(2, 0) = 1
                    Filter2ToolStripMenuItem.Text = temp_name
                    Filter2ToolStripMenuItem1.Text = temp_name
                    Filter2ToolStripMenuItem.Visible = True
                    Filter2ToolStripMenuItem1.Visible = True
                    Filter2ToolStripMenuItem.Checked = True

                Case 3
                    Filter_array(3, 0) = 1
                    Filter3ToolStripMenuItem.Text = temp_name
                    Filter3ToolStripMenuItem1.Text = temp_name
                    Filter3ToolStripMenuItem.Visible = True
                    Filter3ToolStripMenuItem1.Visible = True
                    Filter3ToolStripMenuItem.Checked = True

                Case 4
                    Filter_array(4, 0) = 1
                    Filter4ToolStripMenuItem.Text = temp_name
                    Filter4ToolStripMenuItem1.Text = temp_name
                    Filter4ToolStripMenuItem.Visible = True
                    Filter4ToolStripMenuItem1.Visible = True
                    Filter4ToolStripMenuItem.Checked = True

                Case 5
                    Filter_array(5, 0) = 1
                    Filter5ToolStripMenuItem.Text = temp_name
                    Filter5ToolStripMenuItem1.Text = temp_name
                    Filter5ToolStripMenuItem.Visible = True
                    Filter5ToolStripMenuItem1.Visible = True
                    Filter5ToolStripMenuItem.Checked = True
            End Select
        End If

100:    check_minmax_wavelenth()
        ' The call above also runs after a cancelled dialog, so the limits are recomputed either
        ' way; Exit Sub then keeps control out of the handlers.
        Exit Sub

99:     If Not (file_stream Is Nothing) Then file_stream.Close()
        ' Label 99 also catches a wrong line count. Column 0 of the row is still 0 here, so the
        ' slot stays free.
        ERROR_Messages(language, 2)
        Exit Sub

98:     ERROR_Messages(language, 4)

    End Sub


    ''' <summary>
    ''' Turns text into a Double whatever decimal mark it uses. Both ',' and '.' are replaced by the
    ''' current culture's decimal separator, and CDbl then parses with that culture. So "2.5" and
    ''' "2,5" both give 2.5. Non-numeric text makes CDbl raise an error, which the calling handlers
    ''' catch with On Error.
    ''' </summary>
    Function double_parser(ByVal input_string As String) As Double
        input_string = input_string.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        input_string = input_string.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Return CDbl(input_string)
    End Function

    ''' <summary>
    ''' Centers lbl_powerdisplay in the form and scales its font with the form width. The size is 40
    ''' times ClientSize.Width over Form_width_init, so a form widened from 800 to 1200 pixels gives
    ''' 60. A Form_width_init of 0 or less keeps the size at 40.
    ''' </summary>
    Sub SetSize_LCD()
        Dim k As Integer

        ' The second pass centers the label again, using the size it has after the first pass set
        ' the new font.
        For k = 0 To 1
            '   This means that I want the label to be centered vertically and horizontally in the
            '   parent client region.
            lbl_powerdisplay.Left = CInt(Me.Width / 2 - lbl_powerdisplay.Width / 2)
            ' Centering uses the outer Width and Height, borders and caption included, while the
            ' font ratio uses the client width.
            lbl_powerdisplay.Top = CInt(Me.Height / 2 - lbl_powerdisplay.Height / 2)
            Dim new_size_ratio As Single

            If Form_width_init > 0 Then
                new_size_ratio = CSng(Me.ClientSize.Width / Form_width_init)
            Else
                new_size_ratio = 1
            End If

            ' Font.Size cannot be set, so a new Font is built from the old name and the new size,
            ' with the default style.
            lbl_powerdisplay.Font = New Font(lbl_powerdisplay.Font.Name, new_size_ratio * 40)
        Next k
    End Sub

    ''' <summary>
    ''' Counts occurrences of Find in Text, returning -1 when Find is Nothing or empty. The search
    ''' restarts one character after each hit, so overlapping matches count: "aaa" holds "aa" twice.
    ''' For a single character such as ';' this is the plain count, or 0 when it is absent.
    ''' </summary>
    Private Function StringCount(Text As String, Find As String, CompareType As StringComparison) As Integer

        'Count a substring in a string.

        Dim nCount As Integer
        Dim nIndex As Integer

        'Check if the string can be searched.
        If IsNothing(Find) OrElse Find.Length = 0 Then
            Return -1
        End If

        'Count a substring in a string.
        nCount = 0
        ' Starting at -1 makes the first IndexOf begin at position 0.
        nIndex = -1
        Do
            nIndex = Text.IndexOf(Find, nIndex + 1, CompareType)
            If nIndex >= 0 Then
                nCount += 1
            End If
        Loop While nIndex >= 0
        Return nCount

    End Function

    ''' <summary>
    ''' Sets which commands are available for one of three states; any other value changes nothing.
    ''' State 0 leaves only open, print, page setup, preview and copy. State 1 enables everything
    ''' except ToolStripButton5. State 2 turns off the file, print, copy and acquisition commands
    ''' but keeps gain, autogain, filters, ToolStripTextBox1, ToolStripButton5, ToolStripButton8 and
    ''' two labels.
    ''' </summary>
    Sub grey_out(ByVal state As Integer)

        If state = 0 Then

            ÖffnenToolStripMenuItem.Enabled = True
            SpeichernToolStripMenuItem.Enabled = False
            SpeichernunterToolStripMenuItem.Enabled = False
            DruckenToolStripMenuItem.Enabled = True
            DruckvorschauToolStripMenuItem.Enabled = True
            SeitenansichtToolStripMenuItem.Enabled = True
            ExportierenToolStripMenuItem.Enabled = False
            EinzelsequenzToolStripMenuItem.Enabled = False
            ScrollModeToolStripMenuItem.Enabled = False
            WiederholuToolStripMenuItem.Enabled = False
            StopToolStripMenuItem.Enabled = False
            LöschenToolStripMenuItem.Enabled = False
            Level1ToolStripMenuItem.Enabled = False
            Level2ToolStripMenuItem.Enabled = False
            Level3ToolStripMenuItem.Enabled = False
            Level4ToolStripMenuItem.Enabled = False
            Level5ToolStripMenuItem.Enabled = False
            Level6ToolStripMenuItem.Enabled = False
            AutogainToolStripMenuItem.Enabled = False
            LoadFilterToolStripMenuItem.Enabled = False
            DeleteFilterToolStripMenuItem.Enabled = False
            NoFilterToolStripMenuItem.Enabled = False
            Filter1ToolStripMenuItem.Enabled = False
            Filter2ToolStripMenuItem.Enabled = False
            Filter3ToolStripMenuItem.Enabled = False
            Filter4ToolStripMenuItem.Enabled = False
            Filter5ToolStripMenuItem.Enabled = False
            Filter1ToolStripMenuItem1.Enabled = False
            Filter2ToolStripMenuItem1.Enabled = False
            Filter3ToolStripMenuItem1.Enabled = False
            Filter4ToolStripMenuItem1.Enabled = False
            Filter5ToolStripMenuItem1.Enabled = False
            TZAInfoToolStripMenuItem1.Enabled = False
            SpeichernToolStripButton.Enabled = False
            ÖffnenToolStripButton.Enabled = True
            DruckenToolStripButton.Enabled = True
            KopierenToolStripButton.Enabled = True
            KopierenToolStripMenuItem.Enabled = True
            ToolStripButton1.Enabled = False
            ToolStripButton2.Enabled = False
            ToolStripButton7.Enabled = False
            ToolStripButton4.Enabled = False
            ToolStripButton3.Enabled = False
            ToolStripTextBox1.Enabled = False
            ToolStripTextBox2.Enabled = False
            ToolStripButton5.Enabled = False
            ToolStripButton6.Enabled = False
            ToolStripButton8.Enabled = False
            ToolStripLabel1.Enabled = False
            ToolStripLabel2.Enabled = False
            ToolStripLabel3.Enabled = False
            ToolStripLabel4.Enabled = False
            ToolStripButton9.Enabled = False

        End If

        If state = 1 Then

            ÖffnenToolStripMenuItem.Enabled = True
            SpeichernToolStripMenuItem.Enabled = True
            SpeichernunterToolStripMenuItem.Enabled = True
            DruckenToolStripMenuItem.Enabled = True
            DruckvorschauToolStripMenuItem.Enabled = True
            SeitenansichtToolStripMenuItem.Enabled = True
            ExportierenToolStripMenuItem.Enabled = True
            EinzelsequenzToolStripMenuItem.Enabled = True
            ScrollModeToolStripMenuItem.Enabled = True
            WiederholuToolStripMenuItem.Enabled = True
            StopToolStripMenuItem.Enabled = True
            LöschenToolStripMenuItem.Enabled = True
            ' Level n is enabled only when LastAllowedGain is at least n. With LastAllowedGain 3,
            ' Level1 to Level3 are on and Level4 to Level6 off.
            If LastAllowedGain >= 1 Then
                Level1ToolStripMenuItem.Enabled = True
            Else
                Level1ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 2 Then
                Level2ToolStripMenuItem.Enabled = True
            Else
                Level2ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 3 Then
                Level3ToolStripMenuItem.Enabled = True
            Else
                Level3ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 4 Then
                Level4ToolStripMenuItem.Enabled = True
            Else
                Level4ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 5 Then
                Level5ToolStripMenuItem.Enabled = True
            Else
                Level5ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 6 Then
                Level6ToolStripMenuItem.Enabled = True
            Else
                Level6ToolStripMenuItem.Enabled = False
            End If
            AutogainToolStripMenuItem.Enabled = True
            LoadFilterToolStripMenuItem.Enabled = True
            DeleteFilterToolStripMenuItem.Enabled = True
            NoFilterToolStripMenuItem.Enabled = True
            Filter1ToolStripMenuItem.Enabled = True
            Filter2ToolStripMenuItem.Enabled = True
            Filter3ToolStripMenuItem.Enabled = True
            Filter4ToolStripMenuItem.Enabled = True
            Filter5ToolStripMenuItem.Enabled = True
            Filter1ToolStripMenuItem1.Enabled = True
            Filter2ToolStripMenuItem1.Enabled = True
            Filter3ToolStripMenuItem1.Enabled = True
            Filter4ToolStripMenuItem1.Enabled = True
            Filter5ToolStripMenuItem1.Enabled = True
            TZAInfoToolStripMenuItem1.Enabled = True
            SpeichernToolStripButton.Enabled = True
            ÖffnenToolStripButton.Enabled = True
            DruckenToolStripButton.Enabled = True
            KopierenToolStripButton.Enabled = True
            KopierenToolStripMenuItem.Enabled = True
            ToolStripButton1.Enabled = True
            ToolStripButton2.Enabled = True
            ToolStripButton7.Enabled = True
            ToolStripButton4.Enabled = True
            ToolStripButton3.Enabled = True
            ToolStripTextBox1.Enabled = True
            ToolStripTextBox2.Enabled = True
            ' ToolStripButton5 switches from the large number display back to the graph, so it is
            ' off while the graph is already shown.
            ToolStripButton5.Enabled = False
            ToolStripButton6.Enabled = True
            ToolStripButton8.Enabled = True
            ToolStripLabel1.Enabled = True
            ToolStripLabel2.Enabled = True
            ToolStripLabel3.Enabled = True
            ToolStripLabel4.Enabled = True
            ToolStripButton9.Enabled = True

        End If

        If state = 2 Then
            ÖffnenToolStripMenuItem.Enabled = False
            SpeichernToolStripMenuItem.Enabled = False
            SpeichernunterToolStripMenuItem.Enabled = False
            DruckenToolStripMenuItem.Enabled = False
            DruckvorschauToolStripMenuItem.Enabled = False
            SeitenansichtToolStripMenuItem.Enabled = False
            ExportierenToolStripMenuItem.Enabled = False
            EinzelsequenzToolStripMenuItem.Enabled = False
            ScrollModeToolStripMenuItem.Enabled = False
            WiederholuToolStripMenuItem.Enabled = False
            StopToolStripMenuItem.Enabled = False
            LöschenToolStripMenuItem.Enabled = False
            ' Gain stays adjustable in state 2, with the same LastAllowedGain limit as in state 1.
            If LastAllowedGain >= 1 Then
                Level1ToolStripMenuItem.Enabled = True
            Else
                Level1ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 2 Then
                Level2ToolStripMenuItem.Enabled = True
            Else
                Level2ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 3 Then
                Level3ToolStripMenuItem.Enabled = True
            Else
                Level3ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 4 Then
                Level4ToolStripMenuItem.Enabled = True
            Else
                Level4ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 5 Then
                Level5ToolStripMenuItem.Enabled = True
            Else
                Level5ToolStripMenuItem.Enabled = False
            End If
            If LastAllowedGain >= 6 Then
                Level6ToolStripMenuItem.Enabled = True
            Else
                Level6ToolStripMenuItem.Enabled = False
            End If
            AutogainToolStripMenuItem.Enabled = True
            LoadFilterToolStripMenuItem.Enabled = True
            DeleteFilterToolStripMenuItem.Enabled = True
            NoFilterToolStripMenuItem.Enabled = True
            Filter1ToolStripMenuItem.Enabled = True
            Filter2ToolStripMenuItem.Enabled = True
            Filter3ToolStripMenuItem.Enabled = True
            Filter4ToolStripMenuItem.Enabled = True
            Filter5ToolStripMenuItem.Enabled = True
            Filter1ToolStripMenuItem1.Enabled = True
            Filter2ToolStripMenuItem1.Enabled = True
            Filter3ToolStripMenuItem1.Enabled = True
            Filter4ToolStripMenuItem1.Enabled = True
            Filter5ToolStripMenuItem1.Enabled = True
            TZAInfoToolStripMenuItem1.Enabled = False
            SpeichernToolStripButton.Enabled = False
            ÖffnenToolStripButton.Enabled = False
            DruckenToolStripButton.Enabled = False
            KopierenToolStripButton.Enabled = False
            KopierenToolStripMenuItem.Enabled = False
            ToolStripButton1.Enabled = False
            ToolStripButton2.Enabled = False
            ToolStripButton7.Enabled = False
            ToolStripButton4.Enabled = False
            ToolStripButton3.Enabled = False
            ToolStripTextBox1.Enabled = True
            ToolStripTextBox2.Enabled = False
            ' This is the button that leads back to state 1, so it must stay on here.
            ToolStripButton5.Enabled = True
            ToolStripButton6.Enabled = False
            ToolStripButton8.Enabled = True
            ToolStripLabel1.Enabled = True
            ToolStripLabel2.Enabled = True
            ToolStripLabel3.Enabled = False
            ToolStripLabel4.Enabled = False
            ToolStripButton9.Enabled = False

        End If


    End Sub

    ''' <summary>
    ''' Narrows min_wavelength and max_wavelength from the detector's range to the overlap with
    ''' every filter whose column 0 is 1. With a detector range of 300 to 1100 and active filters of
    ''' 400 to 900 and 500 to 1000, the result is 500 to 900. The limits are reset first, so a
    ''' filter no longer flagged stops narrowing the range. CInt rounds each limit to the nearest
    ''' whole number, halves to even.
    ''' </summary>
    Sub check_minmax_wavelenth()
        Dim k As Integer

        max_wavelength = max_wavelength_Detector
        min_wavelength = min_wavelength_Detector

        For k = 1 To 5
            If Filter_array(k, 0) = 1 Then
                If CInt(Filter_array(k, 1)) > min_wavelength Then
                    min_wavelength = CInt(Filter_array(k, 1))
                End If
                If CInt(Filter_array(k, 2)) < max_wavelength Then
                    max_wavelength = CInt(Filter_array(k, 2))
                End If
            End If
        Next k

        ' ToolStripTextBox1_Leave is invoked directly, with Nothing as event args, after the
        ' limits are set, so it sees the new range.
        Call ToolStripTextBox1_Leave(Me, Nothing)
    End Sub

    Private Sub EinstellungenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Testing the My.Forms backing field rather than FRM_Preferences avoids creating the
        ' default instance just to check it. If an instance already exists, nothing happens.
        If My.Forms.m_FRM_Preferences Is Nothing Then
            FRM_Preferences.Show()
            Me.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Choosing a fixed level sends V1 to V6 through Send_Device and switches autogain off,
    ''' clearing both the flag and the menu check.
    ''' </summary>
    Private Sub Level1ToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles Level1ToolStripMenuItem.Click

        Call Send_Device("V1")
        Autogain = False
        AutogainToolStripMenuItem.Checked = False

    End Sub

    Private Sub Level2ToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles Level2ToolStripMenuItem.Click

        Call Send_Device("V2")
        Autogain = False
        AutogainToolStripMenuItem.Checked = False
    End Sub


    Private Sub Level3ToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles Level3ToolStripMenuItem.Click

        Call Send_Device("V3")
        Autogain = False
        AutogainToolStripMenuItem.Checked = False
    End Sub


    Private Sub Level4ToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles Level4ToolStripMenuItem.Click

        Call Send_Device("V4")
        Autogain = False
        AutogainToolStripMenuItem.Checked = False

    End Sub


    Private Sub Level5ToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles Level5ToolStripMenuItem.Click

        Call Send_Device("V5")
        Autogain = False
        AutogainToolStripMenuItem.Checked = False

    End Sub


    Private Sub Level6ToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles Level6ToolStripMenuItem.Click

        Call Send_Device("V6")
        Autogain = False
        AutogainToolStripMenuItem.Checked = False

    End Sub


    ''' <summary>
    ''' These four items send B1 to B4 through Send_Device and change no local state.
    ''' </summary>
    Private Sub KHzToolStripMenuItem_Click_1(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles KHzToolStripMenuItem.Click

        Call Send_Device("B1")

    End Sub

    Private Sub KHzToolStripMenuItem1_Click_1(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles KHzToolStripMenuItem1.Click

        Call Send_Device("B2")

    End Sub

    Private Sub HzToolStripMenuItem_Click_1(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles HzToolStripMenuItem.Click

        Call Send_Device("B3")

    End Sub

    Private Sub HzToolStripMenuItem1_Click_1(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles HzToolStripMenuItem1.Click

        Call Send_Device("B4")

    End Sub

    ''' <summary>
    ''' Starts a single run: the x-axis becomes 0 to 1, acquisition_init is set to 1 and both mode
    ''' flags to False, then timer_active is set. The graph is not cleared here.
    ''' </summary>
    Private Sub EinzelsequenzToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles EinzelsequenzToolStripMenuItem.Click

        set_redraw_interval()
        zg1.GraphPane.XAxis.Scale.Max = 1
        zg1.GraphPane.XAxis.Scale.Min = 0
        acquisition_init = 1
        Modus_repeat = False
        Modus_scroll = False


        timer_active = True

    End Sub

    ''' <summary>
    ''' Stopping only clears timer_active; the graph and the mode flags are kept.
    ''' </summary>
    Private Sub StopToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles StopToolStripMenuItem.Click

        timer_active = False

    End Sub

    ''' <summary>
    ''' The axis is first set to 0 to 1, but Graph_clear resets it to 0 to repeat_xwidth when
    ''' Modus_repeat is True, so in repeat mode the axis keeps the repeat width.
    ''' </summary>
    Private Sub LöschenToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles LöschenToolStripMenuItem.Click
        zg1.GraphPane.XAxis.Scale.Max = 1
        zg1.GraphPane.XAxis.Scale.Min = 0
        Graph_clear()

    End Sub

    ''' <summary>
    ''' The axis is set here because Graph_clear reads Modus_repeat before it is set to True below.
    ''' Coming from a single run, Graph_clear would leave the axis alone.
    ''' </summary>
    Private Sub WiederholuToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles WiederholuToolStripMenuItem.Click

        set_redraw_interval()
        zg1.GraphPane.XAxis.Scale.Max = repeat_xwidth
        zg1.GraphPane.XAxis.Scale.Min = 0
        Graph_clear()
        acquisition_init = 1

        timer_active = True
        Modus_repeat = True
        Modus_scroll = False

    End Sub

    ''' <summary>
    ''' These four items send $A, $R, $C and $N through Send_Device and change no local state.
    ''' </summary>
    Private Sub AutonullToolStripMenuItem_Click_1(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles AutonullToolStripMenuItem.Click

        Call Send_Device("$A")

    End Sub

    Private Sub AutonullResetToolStripMenuItem_Click_1(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles AutonullResetToolStripMenuItem.Click

        Call Send_Device("$R")

    End Sub

    Private Sub InvertingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles InvertingToolStripMenuItem.Click

        Call Send_Device("$C")

    End Sub

    Private Sub NoninvertingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles NoninvertingToolStripMenuItem.Click

        Call Send_Device("$N")

    End Sub

    ''' <summary>
    ''' Show returns at once without blocking this form, so the form is disabled by hand before
    ''' FRM_Info appears.
    ''' </summary>
    Private Sub TZAInfoToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs)
        Me.Enabled = False
        FRM_Info.Show()
    End Sub

    ''' <summary>
    ''' Unlike the handler without a Handles clause above, this one shows FRM_Preferences without
    ''' first checking for an existing instance.
    ''' </summary>
    Private Sub EinstellungenToolStripMenuItem_Click_1(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles EinstellungenToolStripMenuItem.Click

        FRM_Preferences.Show()
        Me.Enabled = False

    End Sub

    ''' <summary>
    ''' Empties curve 0 only, and in repeat mode resets the x-axis to 0 to repeat_xwidth. AxisChange
    ''' recomputes the scales for the now empty curve, and Invalidate repaints it.
    ''' </summary>
    Private Sub Graph_clear()
        zg1.GraphPane.CurveList(0).Clear()
        If Modus_repeat = True Then
            zg1.GraphPane.XAxis.Scale.Max = repeat_xwidth
            zg1.GraphPane.XAxis.Scale.Min = 0
        End If
        zg1.AxisChange()
        zg1.Invalidate()

    End Sub

    ''' <summary>
    ''' Resets File_Path and then runs the same handler as Save, so the two commands differ only in
    ''' that reset.
    ''' </summary>
    Private Sub SpeichernunterToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles SpeichernunterToolStripMenuItem.Click
        File_Path = ""
        Call SpeichernToolStripMenuItem_Click(Me, Nothing)

    End Sub

    Private Sub NeuToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs)

        Graph_clear()

    End Sub


    ''' <summary>
    ''' End stops the whole program at once.
    ''' </summary>
    Private Sub BeendenToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles BeendenToolStripMenuItem.Click
        End

    End Sub

    Private Sub DruckenToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles DruckenToolStripMenuItem.Click

        zg1.DoPrint()

    End Sub

    Private Sub SeitenansichtToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles SeitenansichtToolStripMenuItem.Click

        zg1.DoPrintPreview()

    End Sub


    Private Sub DruckvorschauToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles DruckvorschauToolStripMenuItem.Click

        zg1.DoPageSetup()

    End Sub

    Private Sub KopierenToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles KopierenToolStripMenuItem.Click

        ' False suppresses ZedGraph's message confirming the copy to the clipboard.
        zg1.Copy(False)


    End Sub

    Private Sub ExportierenToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ExportierenToolStripMenuItem.Click

        ' SaveAs opens ZedGraph's own dialog for saving the graph as an image.
        zg1.SaveAs()


    End Sub

    Private Sub EinfügenToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs)
        zg1.GetImage()

    End Sub

    Private Sub NeuToolStripButton_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs)
        Graph_clear()
    End Sub

    Private Sub ÖffnenToolStripButton_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ÖffnenToolStripButton.Click
        ÖffnenToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub SpeichernToolStripButton_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles SpeichernToolStripButton.Click
        SpeichernToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub DruckenToolStripButton_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles DruckenToolStripButton.Click
        zg1.DoPrint()
    End Sub

    Private Sub KopierenToolStripButton_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles KopierenToolStripButton.Click
        zg1.Copy(False)
    End Sub

    Private Sub InfoToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles InfoToolStripMenuItem.Click
        FRM_About.Show()
        Me.Enabled = False
    End Sub

    ''' <summary>
    ''' ToolStripButton1, 2, 4, 3 and 7 reuse the single-run, repeat, stop, clear and scroll
    ''' handlers. Those handlers do not read their arguments, so Me and Nothing are enough.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ToolStripButton1.Click
        Call EinzelsequenzToolStripMenuItem_Click(Me, Nothing)

    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ToolStripButton2.Click
        Call WiederholuToolStripMenuItem_Click(Me, Nothing)

    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ToolStripButton4.Click
        Call StopToolStripMenuItem_Click(Me, Nothing)

    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ToolStripButton3.Click
        Call LöschenToolStripMenuItem_Click(Me, Nothing)

    End Sub

    Private Sub TZAInfoToolStripMenuItem1_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles TZAInfoToolStripMenuItem1.Click
        Me.Enabled = False
        FRM_Info.Show()
    End Sub

    ''' <summary>
    ''' Returns from the large number display to the graph. It stops the timer first, restores the
    ''' graph interval time_delay, clears and resizes the graph, and enables commands through state
    ''' 1.
    ''' </summary>
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ToolStripButton5.Click

        timer_active = False
        zg1.Visible = True
        lbl_powerdisplay.Visible = False
        MOD_Timer.Interval = time_delay
        Graph_clear()
        SetSize_Graph()
        grey_out(1)
    End Sub

    ''' <summary>
    ''' Switches to the large number display: it hides the graph, sets the timer to delay_display
    ''' and starts it, then limits commands through state 2. The label starts empty at the top-left
    ''' corner, and SetSize_LCD centers it later.
    ''' </summary>
    Private Sub ToolStripButton6_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ToolStripButton6.Click
        zg1.Visible = False
        lbl_powerdisplay.Visible = True
        MOD_Timer.Interval = delay_display
        timer_active = True
        grey_out(2)
        lbl_powerdisplay.Text = ""
        lbl_powerdisplay.Left = 0
        lbl_powerdisplay.Top = 0

    End Sub

    ''' <summary>
    ''' Turns autogain on and clears the Checked mark of ToolStripButton1 to 6; the level handlers
    ''' above turn autogain off again.
    ''' </summary>
    Private Sub AutogainToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles AutogainToolStripMenuItem.Click
        AutogainToolStripMenuItem.Checked = True
        Autogain = True
        ToolStripButton1.Checked = False
        ToolStripButton2.Checked = False
        ToolStripButton3.Checked = False
        ToolStripButton4.Checked = False
        ToolStripButton5.Checked = False
        ToolStripButton6.Checked = False
    End Sub

    ''' <summary>
    ''' Works like repeat mode but also sets Modus_scroll to True. The axis is set before
    ''' Graph_clear for the same reason as in WiederholuToolStripMenuItem_Click.
    ''' </summary>
    Private Sub ScrollModeToolStripMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ScrollModeToolStripMenuItem.Click
        set_redraw_interval()
        zg1.GraphPane.XAxis.Scale.Max = repeat_xwidth
        zg1.GraphPane.XAxis.Scale.Min = 0
        Graph_clear()
        acquisition_init = 1

        timer_active = True
        Modus_repeat = True
        Modus_scroll = True
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles ToolStripButton7.Click
        Call ScrollModeToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Recomputes the range from Filter_array column 0; the menu item's Checked state itself is not
    ''' read there.
    ''' </summary>
    Private Sub Filter1ToolStripMenuItem_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Filter1ToolStripMenuItem.CheckStateChanged

        check_minmax_wavelenth()

    End Sub

End Class
