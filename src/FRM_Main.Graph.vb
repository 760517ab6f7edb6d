' Loads persisted settings from the registry, builds the ZedGraph chart and starts the device,
' reader and acquisition threads. After that, this part of the form is driven from outside.
' updatemeasure dispatches each device reply by its leading characters, updateframe and
' buffer_error report link and buffer state, and redraw_graph appends one sample per call. Form
' fields such as begin_zero, Units, repeat_xwidth, the mode flags and the interval_loop counters
' are shared by the load code, the graph drawing, the context menu and the file save, so changing
' one affects how the others behave. Closing the form only sets the termination flags held by
' MOD_Communication and MOD_Timer.
Imports ZedGraph
Imports System.Threading
Imports System.IO.Ports

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    Private Sub FRM_Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim lang As String
        Dim i As Integer
        Dim Thread_Timer As Thread
        Dim Thread_Comm As Thread
        Dim Thread_Comm_Device As Thread



        ' Only X_repeat_width is tested for presence. If it exists but another value is missing,
        ' the default passed to GetValue further down is used for that value instead.
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "X_repeat_width", Nothing) Is Nothing Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "X_repeat_width", "100")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "beginn_zero", "false")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "time_delay", "30")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Lambda", "500")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "delay_display", "500")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "averaging_samples", "10")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "zero_samples", "10")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Units", "0") 'Units 0 for nw and 1 for dBm

            ' The language comes from the two-letter culture prefix. For example, "de-DE" gives
            ' "de" and stores DE, "zh-CN" stores CN, and any other culture stores EN.
            lang = Microsoft.VisualBasic.Left(Application.CurrentCulture.Name, 2)

            Select Case lang
                Case "de"
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "language", "DE")
                Case "en"
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "language", "EN")
                Case "zh"
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "language", "CN")
                Case Else
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "language", "EN")
            End Select

        End If
        ' The handler is detached while Lambda is written into ToolStripTextBox1, so setting the
        ' text at startup does not run ToolStripTextBox1_TextChanged. It is reattached once all
        ' values are read.
        RemoveHandler ToolStripTextBox1.TextChanged, AddressOf ToolStripTextBox1_TextChanged

        ' The registry returns plain objects, so each assignment relies on Visual Basic's implicit
        ' conversion to the field's type. A stored value that cannot be converted throws here.
        repeat_xwidth = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "X_repeat_width", "100")
        time_delay = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "time_delay", "30")
        begin_zero = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "beginn_zero", "false")
        ToolStripTextBox1.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Lambda", "500")
        delay_display = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "delay_display", "500")
        language = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "language", "EN")
        average_samples = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "averaging_samples", "10")
        Zero_samples = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "zero_samples", "10")
        Units = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Units", "0")
        AddHandler ToolStripTextBox1.TextChanged, AddressOf ToolStripTextBox1_TextChanged


        ' CreateGraph reads begin_zero and Units, so it must run after the registry values above
        ' are loaded.
        CreateGraph(zg1)
        SetSize_Graph()

        language_change(language, "MAIN")

        ToolStripStatusLabel1.Text = CON_Status(language, 0)
        ToolStripTextBox2.Text = time_delay
        grey_out(0)

        ' Every column of the 6 x 204 table starts with 1 in row 0 and 0 in rows 1 to 5.
        ' Afterwards, row 0 of column 2 is set to 2000, and the No Filter menu item is shown as
        ' checked.
        For i = 0 To 203
            Filter_array(0, i) = 1
            Filter_array(1, i) = 0
            Filter_array(2, i) = 0
            Filter_array(3, i) = 0
            Filter_array(4, i) = 0
            Filter_array(5, i) = 0
        Next
        Filter_array(0, 2) = 2000
        NoFilterToolStripMenuItem.Checked = True

        '###########################################################
        Thread_Comm_Device = New Thread(AddressOf OpenDevice)
        ' None of the three threads sets IsBackground, so each is a foreground thread and keeps
        ' the process alive until it returns. FRM_Main_FormClosing only raises the termination
        ' flags and does not wait for the threads.
        Thread_Comm_Device.Start()

        Thread_Comm = New Thread(AddressOf Read_Device)
        Thread_Comm.Start()

        Thread_Timer = New Thread(AddressOf acquisition_timer)
        Thread_Timer.Priority = ThreadPriority.Highest
        Thread_Timer.Start()

    End Sub

    ''' <summary>
    ''' Only the visible view is laid out: the graph while zg1 is shown, otherwise the LCD-style
    ''' display.
    ''' </summary>
    Private Sub FRM_Main_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        If zg1.Visible = True Then
            SetSize_Graph()
        Else
            SetSize_LCD()
        End If
    End Sub

    Private Sub FRM_Main_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        MOD_Communication.termination = True
        MOD_Timer.termination = True
    End Sub


    ''' <summary>
    ''' Apart from the final AxisChange call, the setup works on zg1 directly rather than on the zgc
    ''' parameter.
    ''' </summary>
    Private Sub CreateGraph(ByVal zgc As ZedGraphControl)

        ' get a reference to the GraphPane
        Dim myPane As GraphPane = zg1.GraphPane

        ' The curve starts empty. redraw_graph later casts its Points to IPointListEdit to append
        ' samples, and PointPairList supports that cast.
        Dim list1 As New PointPairList

        ' Generate a red curve without symbols
        Dim myCurve As LineItem = myPane.AddCurve("Channel 1", list1, Color.Red, SymbolType.None)

        ' Hide the legend
        myPane.Legend.IsVisible = False

        myCurve.Symbol.Fill = New Fill(Color.White)


        ' Show the x axis grid
        myPane.XAxis.MajorGrid.IsVisible = True

        myPane.YAxis.Scale.FontSpec.FontColor = Color.Red
        myPane.YAxis.Title.FontSpec.FontColor = Color.Red
        myPane.YAxis.MajorTic.IsOpposite = False
        myPane.YAxis.MinorTic.IsOpposite = False
        myPane.YAxis.MajorGrid.IsZeroLine = False
        myPane.YAxis.Scale.Align = AlignP.Inside
        myPane.YAxis.Scale.FormatAuto = True


        ' The lower Y bound is pinned to 0 only in nW mode (Units 0), because dBm readings can be
        ' negative.
        If begin_zero = True And Units = 0 Then
            myPane.YAxis.Scale.Min = 0
        End If

        myPane.Chart.Fill = New Fill(Color.White, Color.LightGray, 45.0F)
        zg1.IsShowHScrollBar = False
        zg1.IsShowVScrollBar = False
        zg1.IsAutoScrollRange = True
        zg1.IsShowPointValues = True
        Graph_clear()
        zg1.Invalidate()

        zgc.AxisChange()
    End Sub

    ''' <summary>
    ''' Appends one sample and advances the X axis according to the repeat and scroll flags. Axis
    ''' rescaling, the unit title and the repaint run only on some calls, counted by
    ''' interval_loop_counter.
    ''' </summary>
    Public Sub redraw_graph(y As Double)

        Dim list As IPointListEdit
        Dim curve As LineItem
        Dim myPane As GraphPane
        Dim Xscale As Scale
        Dim x As Double

        ' If there is no curve, no curve object or no editable point list, the sample is dropped
        ' without error.
        If zg1.GraphPane.CurveList.Count <= 0 Then

            Exit Sub

        End If

        myPane = zg1.GraphPane

        curve = DirectCast(myPane.CurveList(0), LineItem)

        If curve Is Nothing Then

            Exit Sub

        End If

        list = DirectCast(curve.Points, IPointListEdit)

        If list Is Nothing Then

            Exit Sub

        End If

        ' deliver x and y value to graph
        x = list.Count
        ' X is the point count before the add, so samples are numbered 0, 1, 2 and so on, with one
        ' X unit per sample.
        list.Add(x, y)
        Xscale = zg1.GraphPane.XAxis.Scale

        ' In free-running mode the axis grows ahead of the data. For example, with Max 100 and
        ' MajorStep 10, the sample at x = 91 moves Max to 101 and keeps Min at 0.
        If Modus_repeat = False Then

            If (x > Xscale.Max - Xscale.MajorStep) Then

                Xscale.Max = Xscale.MajorStep + x
                Xscale.Min = 0

            End If

        Else

            ' In scroll mode the view shows the last repeat_xwidth samples. For example, with a
            ' width of 100 and x = 150, the axis shows 50 to 150.
            If Modus_scroll = True Then
                If list.Count >= repeat_xwidth Then

                    zg1.GraphPane.XAxis.Scale.Min = x - repeat_xwidth
                    zg1.GraphPane.XAxis.Scale.Max = x

                End If

            Else
                ' Without scrolling, the graph is cleared once the count reaches repeat_xwidth, so
                ' the next sample starts again at x = 0.
                If list.Count >= repeat_xwidth Then
                    Graph_clear()
                End If

            End If

        End If


        'interval loop redraw
        If interval_loop_counter <= 0 And interval_loop_block = False Then


            ' Under autoscale, MinAuto is left off while begin_zero holds in nW mode, so the 0
            ' lower bound survives rescaling. When autoscale is off, both bounds are frozen at the
            ' current scale.
            If context_menue_autoscale = True Then

                zg1.GraphPane.YAxis.Scale.MaxAuto = True

                If begin_zero = False Or Units = 1 Then
                    zg1.GraphPane.YAxis.Scale.MinAuto = True
                End If

            Else
                zg1.GraphPane.YAxis.Scale.MaxAuto = False
                zg1.GraphPane.YAxis.Scale.MinAuto = False
            End If

            zg1.AxisChange()

            ' IsOmitMag stops ZedGraph adding its own magnitude to the title. Instead, the last
            ' two characters of the title are replaced by a unit that matches Scale.Mag; for
            ' example, Mag 3 gives "µW". Because of this, the title must end in a two-character
            ' unit, which is why watts is written as " W". Any Mag value not listed leaves the
            ' title unchanged.
            zg1.GraphPane.YAxis.Title.IsOmitMag = True

            If Units = 0 Then

                Select Case zg1.GraphPane.YAxis.Scale.Mag
                    Case Is <= 0
                        zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & "nW"

                    Case 3
                        zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & "µW"

                    Case 6
                        zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & "mW"

                    Case 9
                        zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & " W"

                    Case 12
                        zg1.GraphPane.YAxis.Title.Text = Microsoft.VisualBasic.Left(zg1.GraphPane.YAxis.Title.Text, Len(zg1.GraphPane.YAxis.Title.Text) - 2) & "kW"

                End Select
            Else

                ' In dBm mode the whole title is replaced, so returning to nW relies on the title
                ' being rebuilt elsewhere with a two-character unit ending.
                zg1.GraphPane.YAxis.Title.Text = "dBm"

            End If

            zg1.Invalidate()

            ' The counter is reloaded after each redraw and counted down on the calls in between.
            ' With interval_loop_set = 3, one call in four redraws. While interval_loop_block is
            ' set, the counter keeps falling below 0 and no redraw happens.
            interval_loop_counter = interval_loop_set

        Else

            interval_loop_counter -= 1


        End If


    End Sub


    ''' <summary>
    ''' Leaves a 10-pixel margin on each side. The height also subtracts the tool strip height plus
    ''' 60 pixels for the area above and below the graph.
    ''' </summary>
    Private Sub SetSize_Graph()
        zg1.Location = New Point(10, 52)
        zg1.Size = New Size(ClientRectangle.Width - 20, ClientRectangle.Height - ToolStrip1.Height - 60)
    End Sub


    ''' <summary>
    ''' Sets how many samples are skipped between redraws. For example, time_delay 30 gives
    ''' Round(1000 / 300) = 3, time_delay 5 gives 20, and 100 or more gives 0, which redraws on
    ''' every sample.
    ''' </summary>
    Private Sub set_redraw_interval()
        If time_delay < 100 Then
            interval_loop_set = Math.Round(1000 / (10 * time_delay))
        Else
            interval_loop_set = 0
        End If
    End Sub


    ''' <summary>
    ''' Removes ZedGraph's built-in entries by key and adds localized entries from
    ''' Context_menue_fill. Column 1 of that table gives the Name, column 2 the Tag that
    ''' Context_Menue acts on, and column 3 the Text.
    ''' </summary>
    Private Sub MyContextMenuBuilder(ByVal control As ZedGraphControl, ByVal menu As ContextMenuStrip, ByVal mousePt As Point, ByVal objState As ZedGraphControl.ContextMenuObjectState) Handles zg1.ContextMenuBuilder

        zg1.ContextMenuStrip.Items.RemoveByKey("copy")
        zg1.ContextMenuStrip.Items.RemoveByKey("page_setup")
        zg1.ContextMenuStrip.Items.RemoveByKey("print")
        zg1.ContextMenuStrip.Items.RemoveByKey("save_as")
        zg1.ContextMenuStrip.Items.RemoveByKey("set_default")
        zg1.ContextMenuStrip.Items.RemoveByKey("save_default")
        zg1.ContextMenuStrip.Items.RemoveByKey("show_val")
        zg1.ContextMenuStrip.Items.RemoveByKey("undo_all")
        zg1.ContextMenuStrip.Items.RemoveByKey("unzoom")

        ' 10 + |Units - 1| gives 11 entries in nW mode and 10 in dBm mode. The 11th entry is the
        ' begin-at-zero toggle, which is only offered in nW mode.
        For i As Integer = 1 To 10 + Math.Abs(Units - 1)


            Dim item1 As New ToolStripMenuItem

            item1.Name = Context_menue_fill(language, i, 1)
            item1.Tag = Context_menue_fill(language, i, 2)
            item1.Text = Context_menue_fill(language, i, 3)

            If i = 6 Then
                If context_menue_show_val = True Then
                    item1.Checked = True
                End If
            End If

            If i = 9 Then
                If context_menue_autoscale = True Then
                    item1.Checked = True
                End If
            End If

            If i = 10 Then
                If context_menue_manuellscale = True Then
                    item1.Checked = True
                End If
            End If

            If i = 11 Then
                If begin_zero = True Then
                    item1.Checked = True
                End If
            End If


            menu.Items.Add(item1)
            ' The entries are created fresh each time the menu is built, so each new item gets
            ' exactly one Click handler.
            AddHandler item1.Click, AddressOf Context_Menue

        Next

    End Sub

    ''' <summary>
    ''' Acts on the Tag of the clicked entry. A Tag that matches no case is ignored.
    ''' </summary>
    Private Sub Context_Menue(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clickedItem As ToolStripItem = CType(sender, ToolStripItem)

        Select Case CType(clickedItem.Tag, String)

            Case "Copy"

                zg1.Copy(False)

            Case "page_setup"

                zg1.DoPageSetup()

            Case "print"

                zg1.DoPrint()

            Case "save_as"

                zg1.SaveAs()

            Case "set_default"

                zg1.RestoreScale(zg1.GraphPane)


            Case "show_val"

                If zg1.IsShowPointValues = False Then
                    zg1.IsShowPointValues = True
                    context_menue_show_val = True
                Else
                    zg1.IsShowPointValues = False
                    context_menue_show_val = False
                End If

            Case "undo_all"

                zg1.ZoomOutAll(zg1.GraphPane)

            Case "unzoom"

                zg1.ZoomOut(zg1.GraphPane)

            Case "Autoscale"
                ' Turning autoscale off marks manual scaling. The next redraw in redraw_graph then
                ' sets MaxAuto and MinAuto to False, so the current range is frozen.
                If context_menue_autoscale = True Then
                    context_menue_autoscale = False
                    context_menue_manuellscale = True
                    zg1.AxisChange()
                Else


                    ' Turning autoscale on mirrors the rule in redraw_graph: the lower bound stays
                    ' at 0 while begin_zero is set, and otherwise it is automatic.
                    zg1.GraphPane.YAxis.Scale.MaxAuto = True
                    If begin_zero = True Then

                        zg1.GraphPane.YAxis.Scale.Min = 0

                    Else

                        zg1.GraphPane.YAxis.Scale.MinAuto = True


                    End If
                    zg1.GraphPane.YAxis.Scale.MaxAuto = True
                    zg1.AxisChange()
                    zg1.Invalidate()
                    context_menue_manuellscale = False
                    context_menue_autoscale = True
                End If

            Case "Manuscale"

                zg1.GraphPane.YAxis.Scale.FormatAuto = True
                ' The main form is disabled so that only FRM_MScale takes input while it is open.
                Me.Enabled = False
                FRM_MScale.Show()

            Case "Begin_zero"

                ' The flag changes the axis at once and is also read on each later autoscale
                ' redraw and by the next context menu build.
                If begin_zero = True Then
                    begin_zero = False
                    zg1.GraphPane.YAxis.Scale.MinAuto = True

                Else
                    zg1.GraphPane.YAxis.Scale.Min = 0
                    begin_zero = True


                End If

                zg1.AxisChange()
                zg1.Invalidate()

        End Select

    End Sub

    ''' <summary>
    ''' Dispatches a device reply by its first one or two characters. The checks are independent
    ''' Ifs, so one reply can reach more than one handler. For example, a reply starting with "DE"
    ''' reaches Return_Detektor_Error and skips the reset at the end.
    ''' </summary>
    Public Sub updatemeasure(ByVal Return_String As String)

        If Microsoft.VisualBasic.Left(Return_String, 1) = "V" Then
            Return_Gain(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "B" Then
            Return_Bandwith(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "I" Then

            Return_Measure(Return_String)

        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "C" Then
            Return_Invert(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "N" Then
            Return_Invert(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "F" Then
            Return_Invert(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "A" Then
            Return_Autozero(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "R" Then
            Return_Autozero(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "S" Then
            Return_OPMInfo(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 2) = "Da" Then
            Return_OPMInfo(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 2) = "De" Then
            Return_OPMInfo(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "T" Then
            Return_OPMInfo(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "O" Then
            Return_OPMInfo(Return_String)
        End If

        If Microsoft.VisualBasic.Left(Return_String, 1) = "K" Then
            Return_LambdaCorrection(Return_String)
        End If


        If Microsoft.VisualBasic.Left(Return_String, 2) = "DE" Then
            Return_Detektor_Error(Return_String)
        End If


        If Microsoft.VisualBasic.Left(Return_String, 1) = "G" Then
            Return_UsableGains(Return_String)
        End If

        ' While DET_ERR is set, any reply that does not start with "DE" resets the error state by
        ' passing "DETOK".
        If DET_ERR = True And Not Microsoft.VisualBasic.Left(Return_String, 2) = "DE" Then
            Return_Detektor_Error("DETOK")
        End If

    End Sub

    ''' <summary>
    ''' LED 1 shows red with grey_out(0), and LED 2 shows green with grey_out(1). Any other value
    ''' updates only the status text and Device_Comm_Status.
    ''' </summary>
    Public Sub updateframe(LED As Integer, status As Integer)

        ToolStripStatusLabel1.Text = CON_Status(language, status)
        Device_Comm_Status = status

        If LED = 1 Then
            ToolStripStatusLabel1.Image = My.Resources.LedRed
            grey_out(0)
        End If

        If LED = 2 Then
            ToolStripStatusLabel1.Image = My.Resources.LedGreen
            grey_out(1)
        End If

    End Sub

    ''' <summary>
    ''' Code 1 blocks redraws and adds one more skipped call to the redraw interval. Each repeat
    ''' adds another, so the interval keeps growing. Code 2 lifts the block, and code 3 shows an
    ''' error and clears timer_active.
    ''' </summary>
    Public Sub buffer_error(err As Integer)


        If err = 1 Then
            interval_loop_set = interval_loop_set + 1
            interval_loop_block = True
        End If

        If err = 2 Then

            interval_loop_block = False
        End If

        If err = 3 Then

            ERROR_Messages(language, err)
            timer_active = False
        End If

    End Sub


    Public Sub settings_init(lang_change As Boolean, unit_change As Boolean)

        Dim unit As String
        Dim wavelength As String

        If begin_zero = True Then
            zg1.GraphPane.YAxis.Scale.Min = 0
        End If

        ' If both views are visible, the display delay wins because it is checked last.
        If zg1.Visible = True Then
            Interval = time_delay
        End If

        If unit_change = True Then
            Graph_clear()
        End If

        If lbl_powerdisplay.Visible = True Then
            Interval = delay_display
        End If


        If lang_change = True Or unit_change = True Then
            zg1.GraphPane.XAxis.Scale.Max = 1
            zg1.GraphPane.XAxis.Scale.Min = 0
            ' Keeps the text after the first space of each status label so it can be appended
            ' again after language_change rewrites the labels. Mid is 1-based, so IndexOf + 2
            ' starts just past the space. For example, "Unit: nW" has its space at index 5, so Mid
            ' starts at 7 and gives "nW".
            wavelength = Microsoft.VisualBasic.Mid(ToolStripStatusLabel3.Text, ToolStripStatusLabel3.Text.IndexOf(" ") + 2)
            unit = Microsoft.VisualBasic.Mid(ToolStripStatusLabel2.Text, ToolStripStatusLabel2.Text.IndexOf(" ") + 2)

            language_change(language, "ALL")

            ToolStripStatusLabel2.Text = ToolStripStatusLabel2.Text & unit
            ToolStripStatusLabel3.Text = ToolStripStatusLabel3.Text & wavelength

        End If

        zg1.AxisChange()
        zg1.Invalidate()

        ToolStripStatusLabel1.Text = CON_Status(language, Device_Comm_Status)
        ToolStripTextBox2.Text = time_delay

    End Sub


    Private Sub SpeichernToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SpeichernToolStripMenuItem.Click


        ' Any runtime error in this routine jumps to err2 and shows error message 1.
        On Error GoTo err2

        Dim MySaveFile As New SaveFileDialog
        Dim myCurve As LineItem = DirectCast(zg1.GraphPane.CurveList.Item(0), LineItem)
        Dim writer As System.IO.StreamWriter
        Dim ModuleList As IPointList
        Dim i As Integer

        If myCurve Is Nothing Then
            Exit Sub
        End If

        ModuleList = myCurve.Points

        Send_Device("$I")

        ' Only the first save asks for a path and type. Later saves overwrite the same file in the
        ' same format without asking.
        If File_Path = "" Then

            MySaveFile.Filter = "TZA files (*.TZA)|*.TZA|All files (*.*)|*.*|CSV files (*.CSV)|*.CSV"
            MySaveFile.FilterIndex = 1
            MySaveFile.RestoreDirectory = True
            MySaveFile.AddExtension = True

            If MySaveFile.ShowDialog() = DialogResult.OK Then

                File_Path = MySaveFile.FileName
                File_FilterIndex = MySaveFile.FilterIndex

            Else

                Exit Sub
            End If
        Else
            MySaveFile.FileName = File_Path
            MySaveFile.FilterIndex = File_FilterIndex

        End If

        ' False overwrites any existing file rather than appending to it.
        writer = New System.IO.StreamWriter(MySaveFile.FileName, False)

        If Not (writer Is Nothing Or ModuleList Is Nothing) Then

            writer.Write("Date and time :" & Date.Now.ToLocalTime())
            writer.Write(vbCrLf)
            writer.Write("Wavelength: " & ToolStripTextBox1.Text & "nm")
            writer.Write(vbCrLf)
            writer.Write("Filter: ")

            If Filter1ToolStripMenuItem.Checked = True Then
                writer.Write(Filter1ToolStripMenuItem.Text & "; ")
            End If

            If Filter2ToolStripMenuItem.Checked = True Then
                writer.Write(Filter2ToolStripMenuItem.Text & "; ")
            End If

            If Filter3ToolStripMenuItem.Checked = True Then
                writer.Write(Filter3ToolStripMenuItem.Text & "; ")
            End If

            If Filter4ToolStripMenuItem.Checked = True Then
                writer.Write(Filter4ToolStripMenuItem.Text & "; ")
            End If

            If Filter5ToolStripMenuItem.Checked = True Then
                writer.Write(Filter5ToolStripMenuItem.Text & "; ")
            End If

            If NoFilterToolStripMenuItem.Checked = True Then
                writer.Write(NoFilterToolStripMenuItem.Text & "; ")
            End If

            writer.Write(vbCrLf)

            If Units = 0 Then
                writer.Write("Unit: nW")
            Else
                writer.Write("Unit: dBm")
            End If

            writer.Write(vbCrLf)


            ' CSV (filter index 3) writes one "index;value" line per point. TZA and All files
            ' write every value on one line, each followed by ";". For example, 1.234 and 5.678
            ' become "0;1.23" and "1;5.68" in CSV, or "1.23;5.68;" otherwise.
            For i = 0 To ModuleList.Count() - 1  '20090318
                If Not ModuleList(i) Is Nothing Then '201100702
                    If MySaveFile.FilterIndex = 3 Then
                        writer.Write(i) '20090318
                        writer.Write(";")
                        writer.Write(Math.Round(ModuleList(i).Y, 2)) '20090318
                        writer.Write(vbCrLf)
                    Else
                        writer.Write(Math.Round(ModuleList(i).Y, 2)) '20090318
                        writer.Write(";")
                    End If
                End If
            Next

            writer.Dispose()
            writer.Close()

        End If

        Exit Sub

err2:

        ERROR_Messages(language, 1)


    End Sub

End Class
