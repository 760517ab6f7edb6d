' Exchanges text commands and replies with a measuring device through FTD2XX.DLL. OpenDevice opens
' the device by description, configures the line and sends a start-up command sequence. It then
' supervises the link, reopening it whenever ERR_Status is raised, until termination is set.
' Read_Device polls the driver's receive queue, builds each reply byte by byte up to a carriage
' return, and hands the text to FRM_Main.updatemeasure through Invoke. The Return_* routines turn
' such replies into values and menu states on FRM_Main; Return_Measure converts a reading into
' corrected, averaged power for the display and graph. FT_Handle, FT_Status and ERR_Status are
' shared module fields, so reads and writes only succeed once OpenDevice has opened the handle.
Imports System.Threading.Thread

Module MOD_Communication

    ''' <summary>
    ''' Aliased to FT_OpenEx; OpenDevice passes flag value 2, which in the D2XX API selects the
    ''' device whose description string matches the first argument.
    ''' </summary>
    Public Declare Function FT_OpenByDescription Lib "FTD2XX.DLL" _
      Alias "FT_OpenEx" (ByVal Description As String, ByVal lngFlags As Integer, ByRef lngHandle As Integer) As Integer

    Public Declare Function FT_SetBaudRate Lib "FTD2XX.DLL" _
        (ByVal lngHandle As Integer, _
        ByVal lngBaudRate As Integer) As Integer

    Public Declare Function FT_SetDataCharacteristics Lib "FTD2XX.DLL" _
        (ByVal lngHandle As Integer, _
        ByVal byWordLength As Byte, _
        ByVal byStopBits As Byte, _
        ByVal byParity As Byte) As Integer

    Public Declare Function FT_SetFlowControl Lib "FTD2XX.DLL" _
        (ByVal lngHandle As Integer, _
        ByVal intFlowControl As Integer, _
        ByVal byXonChar As Byte, _
        ByVal byXoffChar As Byte) As Integer

    Public Declare Function FT_SetTimeouts Lib "FTD2XX.DLL" _
        (ByVal lngHandle As Integer, _
        ByVal lngReadTimeout As Integer, _
        ByVal lngWriteTimeout As Integer) As Integer

    Public Declare Function FT_SetChars Lib "FTD2XX.DLL" _
        (ByVal lngHandle As Integer, _
        ByVal byEventChar As Byte, _
        ByVal byEventCharEnabled As Byte, _
        ByVal byErrorChar As Byte, _
        ByVal byErrorCharEnabled As Byte) As Integer

    Public Declare Function FT_ResetDevice Lib "FTD2XX.DLL" _
        (ByVal lngHandle As Integer) As Integer

    Public Declare Function FT_Purge Lib "FTD2XX.DLL" _
        (ByVal lngHandle As Integer, _
        ByVal lngMask As Integer) As Integer

    Public Declare Function FT_Close Lib "FTD2XX.DLL" _
            (ByVal lngHandle As Integer) As Integer

    ''' <summary>
    ''' With a Declare statement a ByVal String is marshalled as an ANSI buffer, so each ASCII
    ''' character becomes one byte on the wire.
    ''' </summary>
    Public Declare Function FT_Write_String Lib "FTD2XX.DLL" _
         Alias "FT_Write" _
         (ByVal lngHandle As Integer, _
         ByVal lpvBuffer As String, _
         ByVal lngBufferSize As Integer, _
         ByRef lngBytesWritten As Integer) As Integer

    Public Declare Function FT_GetQueueStatus Lib "FTD2XX.DLL" _
        (ByVal lngHandle As Integer, _
        ByRef lngRxBytes As Integer) As Integer

    ''' <summary>
    ''' The driver writes into the String passed here, so the caller must pre-size it (Read_Device
    ''' uses Space(1) for a one-byte read).
    ''' </summary>
    Public Declare Function FT_Read_String Lib "FTD2XX.DLL" _
        Alias "FT_Read" _
        (ByVal lngHandle As Integer, _
        ByVal lpvBuffer As String, _
        ByVal lngBufferSize As Integer, _
        ByRef lngBytesReturned As Integer) As Integer
    Public Declare Function FT_Read_Bytes Lib "FTD2XX.DLL" _
        Alias "FT_Read" _
        (ByVal lngHandle As Integer, _
        ByRef lpvBuffer As Byte, _
        ByVal lngBufferSize As Integer, _
        ByRef lngBytesReturned As Integer) As Integer

    Public Declare Function FT_SetEventNotification Lib "FTD2XX.DLL" (ByVal lngHandle As Integer, ByVal lngEventMask As Integer, _
                                                                      ByVal lngEvent As Integer) As Integer
    ''' <summary>
    ''' Unqualified Sleep calls in this module bind to this kernel32 function and block the calling
    ''' thread for the given milliseconds.
    ''' </summary>
    Public Declare Function Sleep Lib "kernel32.dll" (ByVal lngMilliseconds As Integer) As Integer

    Private Declare Sub CopyMemoryPtr Lib "kernel32" Alias "RtlMoveMemory" _
                        (ByVal Destination As Long, ByVal Source As Long, ByVal Length As Long)
    ''' <summary>
    ''' Shared stop flag: OpenDevice checks it after every connect attempt and every supervision
    ''' pass, Read_Device after every poll.
    ''' </summary>
    Public termination As Boolean


    ''' <summary>
    ''' Starts True so the first OpenDevice pass connects. CloseDevice and failed writes set it
    ''' again to request a reconnect. Only a fully configured open clears it.
    ''' </summary>
    Private ERR_Status As Boolean = True
    ''' <summary>
    ''' Remembers an active detector error so the error message is shown once per episode, not on
    ''' every DETERR reply.
    ''' </summary>
    Public DET_ERR As Boolean = False
    ''' <summary>
    ''' Divisor applied to every reading in Return_Measure; it is set only when
    ''' Return_LambdaCorrection parses the device's reply.
    ''' </summary>
    Public Correction_factor As Double

    ''' <summary>
    ''' Last driver status. It is shared by the open loop, CloseDevice and Read_Device, so one
    ''' routine's result can steer another's checks.
    ''' </summary>
    Private FT_Status As Integer
    Public FT_Handle As Integer
    Private FT_RxQ_Bytes As Integer
    Private Const FT_In_Buffer_Size As Integer = &H100000
    ''' <summary>
    ''' A VB array declaration gives the upper bound, so &amp;HFFFFF (1,048,575) yields &amp;H100000
    ''' (1,048,576) elements, matching FT_In_Buffer_Size.
    ''' </summary>
    Private Const FT_In_Buffer_Index As Integer = &HFFFFF          '  Buffer beginnt mit Index 0
    Public FT_In_Buffer(FT_In_Buffer_Index) As Byte



    ''' <summary>
    ''' Status and purge codes of the D2XX API; the two purge masks are ORed to clear receive and
    ''' transmit buffers together.
    ''' </summary>
    Private FT_OK As Integer = 0
    Private FT_IO_ERROR As Integer = 4
    Private FT_PURGE_RX As Integer = 1
    Private FT_PURGE_TX As Integer = 2
    Public buffer As String

    Private acquisition_break As Boolean = False
    ''' <summary>
    ''' Sample counter for the averaging warm-up in Return_Measure; it grows until it reaches
    ''' FRM_Main.average_samples.
    ''' </summary>
    Public acquisition_init As Integer = 0
    ''' <summary>
    ''' Previous averaged value, carried between Return_Measure calls for the running and
    ''' exponential averages.
    ''' </summary>
    Dim average_old As Double = 0.0


    ''' <summary>
    ''' Runs as a supervision loop until termination. Each pass, if ERR_Status is set, it retries
    ''' opening and configuring the device every 100 ms until that succeeds. It then sends the
    ''' start-up commands and waits one second before checking again.
    ''' </summary>
    Sub OpenDevice()
        Dim LED As Integer
        Dim Status As Integer

        Do
            ' Open the device
            If ERR_Status Then
                ' Every setup step below is guarded by FT_Status = FT_OK, so the first failing
                ' step calls CloseDevice. CloseDevice forces FT_Status to FT_IO_ERROR, which skips
                ' the remaining steps and makes the Loop Until repeat the attempt.
                Do
                    ERR_Status = True
                    FT_Status = FT_OpenByDescription("OPM500", 2, FT_Handle)

                    ' A failed open reports Status 0 with the red LED; with FT_Status not OK the
                    ' loop simply tries again after 100 ms.
                    If FT_Status <> FT_OK Then      ' Prüfen ob das Device Existiert 
                        LED = 1                     ' LED1 = Rot 2 = Grün
                        Status = 0
                    End If
                    If FT_Status = FT_OK Then
                        If FT_SetBaudRate(FT_Handle, 115200) <> FT_OK Then
                            Status = 1
                            LED = 1
                            CloseDevice()

                        End If
                    End If

                    If FT_Status = FT_OK Then

                        ' 8 data bits with stop-bit and parity codes 0, which in the D2XX API mean
                        ' one stop bit and no parity.
                        If FT_SetDataCharacteristics(FT_Handle, 8, 0, 0) <> FT_OK Then
                            Status = 2
                            LED = 1
                            CloseDevice()
                        End If

                    End If

                    If FT_Status = FT_OK Then
                        If FT_SetFlowControl(FT_Handle, &H0, &H0, &H0) <> FT_OK Then
                            Status = 3
                            LED = 1
                            CloseDevice()
                        End If

                    End If

                    If FT_Status = FT_OK Then
                        ' A 1000 ms read timeout is what lets Read_Device end a frame when the
                        ' device stops sending; a write timeout of 0 is passed through unchanged.
                        If FT_SetTimeouts(FT_Handle, 1000, 0) <> FT_OK Then
                            Status = 4
                            LED = 1
                            CloseDevice()
                        End If

                    End If
                    If FT_Status = FT_OK Then
                        ' Enables 0x7E as the driver's event character and leaves error-character
                        ' replacement off.
                        If FT_SetChars(FT_Handle, &H7E, 1, 0, 0) <> FT_OK Then
                            Status = 5
                            LED = 1
                            CloseDevice()
                        End If
                    End If

                    ' Success reports Status 6 with the green LED and clears ERR_Status, then
                    ' resets and purges the device. FT_Status ends up holding the purge result, so
                    ' a failed purge keeps the retry loop running even though ERR_Status is
                    ' already False.
                    If FT_Status = FT_OK Then
                        Status = 6
                        LED = 2
                        ERR_Status = False
                        FT_Status = FT_ResetDevice(FT_Handle)
                        FT_Status = FT_Purge(FT_Handle, FT_PURGE_RX Or FT_PURGE_TX)

                    End If
                    System.Threading.Thread.Sleep(100)
                    ' Each attempt's outcome is pushed to the main form so the connection
                    ' indicator follows every retry.
                    Status_return(LED, Status)
                    ' Stopping during a retry jumps straight to Device_Close and skips the
                    ' start-up command sequence.
                    If termination Then GoTo Device_Close
                Loop Until FT_Status = FT_OK

                ' Start-up commands go out one at a time with pauses, so the device can answer
                ' each before the next arrives. Their replies come back through Read_Device.
                Send_Device("$U")
                Sleep(100)
                Send_Device("V?")
                Sleep(100)
                Send_Device("B?")
                Sleep(100)
                Send_Device("$F")
                Sleep(100)
                Send_Device("$I")
                Sleep(100)
                Send_Device("$R")
                Sleep(500)
                ' The wavelength comes from the current user's registry value "Lambda". The
                ' default "500" applies when that value name is missing under an existing key.
                Send_Wavelength(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Lambda", "500"))
            End If



            ' The link is re-checked once per second; a reconnect only starts on a pass that finds
            ' ERR_Status set.
            System.Threading.Thread.Sleep(1000)
        Loop Until termination

' Reached both on normal loop exit and from the GoTo, so the handle is closed exactly once either
' way.
Device_Close:
        CloseDevice()
    End Sub
    ''' <summary>
    ''' Finds the open main form by name and uses Invoke to run updateframe on its UI thread. If the
    ''' form is not open, On Error Resume Next makes the call a silent no-op.
    ''' </summary>
    Private Sub Status_return(ByVal LED As Integer, ByVal Status As Integer)
        On Error Resume Next
        Dim mainform As FRM_Main = My.Application.OpenForms.Item("FRM_Main")
        mainform.Invoke(New FRM_Main.setcallback_Conn(AddressOf mainform.updateframe), LED, Status)

    End Sub

    Sub CloseDevice()
        Dim LED As Integer
        Dim Status As Integer
        ' "$T" is sent before the handle is closed. ERR_Status is set so OpenDevice reconnects,
        ' and FT_Status so its remaining setup steps are skipped; both outcomes report LED 1.
        Send_Device("$T")
        ' Status 8 marks a failed close and 6 a successful one; the LED stays red in both cases.
        If FT_Close(FT_Handle) <> FT_OK Then
            Status = 8
            LED = 1

        Else
            Status = 6
            LED = 1
        End If

        ' These two assignments are what OpenDevice's loops test, so closing always leads to a
        ' fresh open attempt unless termination is set.
        ERR_Status = True
        FT_Status = FT_IO_ERROR
        Status_return(LED, Status)




    End Sub

    ''' <summary>
    ''' Writes the whole string in one driver call. A failure sets ERR_Status, so OpenDevice's next
    ''' one-second pass reopens the device, and the form is told Status 8. The handle itself is not
    ''' closed here.
    ''' </summary>
    Sub Send_Device(ByVal string_to_send As String)
        On Error Resume Next
        Dim bytes_written As Integer         ' geschriebene Bytes beim String Write
        If FT_Write_String(FT_Handle, string_to_send, Len(string_to_send), bytes_written) <> FT_OK Then
            Dim Status As Integer = 8
            Dim LED As Integer = 1
            ERR_Status = True
            Status_return(LED, Status)

        End If

    End Sub
    ''' <summary>
    ''' Sends "L" followed by the wavelength as four single characters, 10 ms apart. A three-digit
    ''' value is zero-padded: "532" becomes "0532" and sends 0, 5, 3, 2. Longer strings send only
    ''' their first four characters, and shorter ones produce empty writes for the missing
    ''' positions.
    ''' </summary>
    Sub Send_Wavelength(ByVal Wavelength As String)
        ' break is set here and cleared again in Return_LambdaCorrection once the device's
        ' correction reply has been parsed.
        break = True
        Send_Device("L")
        If Len(Wavelength) = 3 Then Wavelength = "0" & Wavelength
        Sleep(10)
        For i = 1 To 4
            Sleep(10)
            Send_Device(Mid(Wavelength, i, 1))
        Next
    End Sub


    ''' <summary>
    ''' Polls the receive queue about every millisecond until termination. When bytes are waiting,
    ''' it rates the queue fill level, reads one CR-terminated reply and passes it to the main
    ''' form's updatemeasure on the UI thread.
    ''' </summary>
    Sub Read_Device()
        On Error Resume Next
        Dim mainform As FRM_Main = My.Application.OpenForms.Item("FRM_Main")
        Dim status_for_buffer As Integer
        Dim inputbuffer_before As Integer
        Dim threshold_crossed As Integer
        Dim buffer_string As String
        Dim lngBytesReturned As Integer
        Dim err_bit As Boolean
        Dim Stop_bit As Boolean

        Do

            Stop_bit = False
            Dim string_to_view As String
            err_bit = False
            string_to_view = ""

            FT_Status = FT_GetQueueStatus(FT_Handle, FT_RxQ_Bytes)

            If FT_RxQ_Bytes > 0 Then

                ' Queue fill is graded 0 to 3 against the form's thresholds. With disarm 100 and
                ' alert 1000, 50 bytes gives 0 and 500 gives 1. A count exactly equal to a
                ' threshold matches no branch and keeps the previous grade.
                If FT_RxQ_Bytes < FRM_Main.threshold_inputbuffer_disarm Then
                    status_for_buffer = 0
                End If
                If FT_RxQ_Bytes > FRM_Main.threshold_inputbuffer_disarm And FT_RxQ_Bytes < FRM_Main.threshold_inputbuffer_alert Then
                    status_for_buffer = 1
                End If

                If FT_RxQ_Bytes > FRM_Main.threshold_inputbuffer_alert And FT_RxQ_Bytes < FRM_Main.max_inputbuffer Then
                    status_for_buffer = 2
                End If

                ' Above the maximum, both driver buffers are purged, which discards pending
                ' replies; the current read loop then typically times out.
                If FT_RxQ_Bytes > FRM_Main.max_inputbuffer Then
                    status_for_buffer = 3
                    FT_Status = FT_Purge(FT_Handle, FT_PURGE_RX Or FT_PURGE_TX)
                End If

                ' buffer_error is only called when the grade changes. threshold_crossed is set
                ' only for 1 to 2, 1 to 0 and 2 to 3; any other change passes on whatever value it
                ' held from before (0 at first).
                If inputbuffer_before <> status_for_buffer Then
                    If inputbuffer_before = 1 And status_for_buffer = 2 Then threshold_crossed = 1
                    If inputbuffer_before = 1 And status_for_buffer = 0 Then threshold_crossed = 2
                    If inputbuffer_before = 2 And status_for_buffer = 3 Then threshold_crossed = 3
                    inputbuffer_before = status_for_buffer

                    mainform.Invoke(New FRM_Main.setcallback_Buff_error(AddressOf mainform.buffer_error), threshold_crossed)

                End If

                Dim string_to_receive As String
                Do

                    ' A fresh one-character buffer is created on each pass because the driver
                    ' overwrites it; Read_Device reads exactly one byte per call.
                    string_to_receive = Space(1)
                    FT_Status = FT_Read_String(FT_Handle, string_to_receive, 1, lngBytesReturned)
                    If FT_Status = FT_OK Then
                        ' Trim strips only spaces, so the LF and CR sent by the meter stay in the
                        ' frame. The loop stops on the CR, which is why every reply handler
                        ' matches text ending in vbLf & vbCr. A read that returns no byte
                        ' within the 1000 ms read timeout, or a byte of 255, also ends the frame.
                        If lngBytesReturned > 0 And Asc(string_to_receive) < 255 Then
                            string_to_view = string_to_view & Trim(string_to_receive)
                        Else
                            Stop_bit = True
                        End If
                    Else
                        ' A driver error ends the frame too; the text gathered so far is still
                        ' delivered below.
                        err_bit = True
                    End If
                Loop Until string_to_receive = vbCr Or Stop_bit Or err_bit

                ' The frame is delivered even if it is empty or cut short by a timeout, so
                ' updatemeasure must cope with incomplete text.
                mainform.Invoke(New FRM_Main.setcallback_measure(AddressOf mainform.updatemeasure), string_to_view)

            End If

            Threading.Thread.Sleep(1)

        Loop Until termination

    End Sub

    ''' <summary>
    ''' Accepts the gain reply with or without "OK", always ending in LF CR, and ignores anything
    ''' else. It checks the matching one of six menu items and stores gain as 1 to 6. The status
    ''' label keeps its text up to and including the first space, then gets the factor appended.
    ''' "Gain x 10" becomes "Gain " &amp; " x 100"; a label without a space becomes just the factor.
    ''' </summary>
    Sub Return_Gain(ByVal Gain As String)

        Select Case Gain
            Case "V1" & vbLf & vbCr, "V1OK" & vbLf & vbCr
                FRM_Main.Level1ToolStripMenuItem.Checked = True
                FRM_Main.Level2ToolStripMenuItem.Checked = False
                FRM_Main.Level3ToolStripMenuItem.Checked = False
                FRM_Main.Level4ToolStripMenuItem.Checked = False
                FRM_Main.Level5ToolStripMenuItem.Checked = False
                FRM_Main.Level6ToolStripMenuItem.Checked = False
                FRM_Main.ToolStripStatusLabel2.Text = Left(FRM_Main.ToolStripStatusLabel2.Text, FRM_Main.ToolStripStatusLabel2.Text.IndexOf(" ") + 1) & " x 1"
                FRM_Main.gain = 1
            Case "V2" & vbLf & vbCr, "V2OK" & vbLf & vbCr
                FRM_Main.Level1ToolStripMenuItem.Checked = False
                FRM_Main.Level2ToolStripMenuItem.Checked = True
                FRM_Main.Level3ToolStripMenuItem.Checked = False
                FRM_Main.Level4ToolStripMenuItem.Checked = False
                FRM_Main.Level5ToolStripMenuItem.Checked = False
                FRM_Main.Level6ToolStripMenuItem.Checked = False
                FRM_Main.ToolStripStatusLabel2.Text = Left(FRM_Main.ToolStripStatusLabel2.Text, FRM_Main.ToolStripStatusLabel2.Text.IndexOf(" ") + 1) & " x 10"
                FRM_Main.gain = 2
            Case "V3" & vbLf & vbCr, "V3OK" & vbLf & vbCr
                FRM_Main.Level1ToolStripMenuItem.Checked = False
                FRM_Main.Level2ToolStripMenuItem.Checked = False
                FRM_Main.Level3ToolStripMenuItem.Checked = True
                FRM_Main.Level4ToolStripMenuItem.Checked = False
                FRM_Main.Level5ToolStripMenuItem.Checked = False
                FRM_Main.Level6ToolStripMenuItem.Checked = False
                FRM_Main.ToolStripStatusLabel2.Text = Left(FRM_Main.ToolStripStatusLabel2.Text, FRM_Main.ToolStripStatusLabel2.Text.IndexOf(" ") + 1) & " x 100"
                FRM_Main.gain = 3
            Case "V4" & vbLf & vbCr, "V4OK" & vbLf & vbCr
                FRM_Main.Level1ToolStripMenuItem.Checked = False
                FRM_Main.Level2ToolStripMenuItem.Checked = False
                FRM_Main.Level3ToolStripMenuItem.Checked = False
                FRM_Main.Level4ToolStripMenuItem.Checked = True
                FRM_Main.Level5ToolStripMenuItem.Checked = False
                FRM_Main.Level6ToolStripMenuItem.Checked = False
                FRM_Main.ToolStripStatusLabel2.Text = Left(FRM_Main.ToolStripStatusLabel2.Text, FRM_Main.ToolStripStatusLabel2.Text.IndexOf(" ") + 1) & " x 1000"
                FRM_Main.gain = 4
            Case "V5" & vbLf & vbCr, "V5OK" & vbLf & vbCr
                FRM_Main.Level1ToolStripMenuItem.Checked = False
                FRM_Main.Level2ToolStripMenuItem.Checked = False
                FRM_Main.Level3ToolStripMenuItem.Checked = False
                FRM_Main.Level4ToolStripMenuItem.Checked = False
                FRM_Main.Level5ToolStripMenuItem.Checked = True
                FRM_Main.Level6ToolStripMenuItem.Checked = False
                FRM_Main.ToolStripStatusLabel2.Text = Left(FRM_Main.ToolStripStatusLabel2.Text, FRM_Main.ToolStripStatusLabel2.Text.IndexOf(" ") + 1) & " x 10.000"
                FRM_Main.gain = 5
            Case "V6" & vbLf & vbCr, "V6OK" & vbLf & vbCr
                FRM_Main.Level1ToolStripMenuItem.Checked = False
                FRM_Main.Level2ToolStripMenuItem.Checked = False
                FRM_Main.Level3ToolStripMenuItem.Checked = False
                FRM_Main.Level4ToolStripMenuItem.Checked = False
                FRM_Main.Level5ToolStripMenuItem.Checked = False
                FRM_Main.Level6ToolStripMenuItem.Checked = True
                FRM_Main.ToolStripStatusLabel2.Text = Left(FRM_Main.ToolStripStatusLabel2.Text, FRM_Main.ToolStripStatusLabel2.Text.IndexOf(" ") + 1) & " x 100.000"
                FRM_Main.gain = 6
        End Select

    End Sub


    ''' <summary>
    ''' Parses one reading and converts it. The steps are: sign removed; progress bar level and
    ''' autogain; filter and correction factor; unit scaling to nano; sign restored; auto-zero;
    ''' averaging; optional dBm; then graph and display. On Error Resume Next lets any failing step
    ''' be skipped while the rest continue.
    ''' </summary>
    Sub Return_Measure(ByVal Amplitude As String)
        On Error Resume Next

        Dim value As Double
        Dim prefix_short As String = "nA"

        Dim average As Double
        Dim filter_calc As Double


        Dim prefix As String
        Dim Loop_var As Integer

        ' The reply carries a leading character, the number, a two-letter unit and LF CR.
        ' "+123.45nA" & vbLf & vbCr has length 11, so the number is Mid(2, 6) = "123.45" and the
        ' unit Mid(8, 2) = "nA".
        prefix = Mid(Amplitude, Len(Amplitude) - 3, 2)
        value = FRM_Main.double_parser(Mid(Amplitude, 2, Len(Amplitude) - 5))

        Dim Negtive_numbers As Boolean
        ' Scaling, the bar level and the digit count work on the magnitude; the sign is restored
        ' after unit scaling.
        If value < 0 Then
            Negtive_numbers = True
            value = value * (-1)
        Else
            Negtive_numbers = False

        End If

        '---------------------------standart gain level adjust&black monster lamp
        If FRM_Main.Level1ToolStripMenuItem.Checked Then        ' Analog Pegelanpassung zur Fortschrittsanzeige
            ' Levels 1/4, 2/5 and 3/6 share divisors; 6142.5 at level 1 gives 6142.5 / 122.85 =
            ' 50. A result outside the bar's range raises an error that On Error Resume Next
            ' skips, leaving the bar as it was.
            FRM_Main.ToolStripProgressBar1.Value = value / 122.85 ' Stufe 1
        End If
        If FRM_Main.Level2ToolStripMenuItem.Checked Then
            FRM_Main.ToolStripProgressBar1.Value = value / 12.285 ' Stufe 10
        End If
        If FRM_Main.Level3ToolStripMenuItem.Checked Then
            FRM_Main.ToolStripProgressBar1.Value = value / 1.2285 ' Stufe 100
        End If
        If FRM_Main.Level4ToolStripMenuItem.Checked Then
            FRM_Main.ToolStripProgressBar1.Value = value / 122.85
        End If
        If FRM_Main.Level5ToolStripMenuItem.Checked Then
            FRM_Main.ToolStripProgressBar1.Value = value / 12.285
        End If
        If FRM_Main.Level6ToolStripMenuItem.Checked Then
            FRM_Main.ToolStripProgressBar1.Value = value / 1.2285
        End If

        If FRM_Main.ToolStripProgressBar1.Value > FRM_Main.Autogain_up_threshold Then FRM_Main.ToolStripProgressBar1.ForeColor = Color.Red     ' Pegel kontroliren
        ' Above the upper threshold with Autogain on, one lower gain is requested: gain 3 sends
        ' "V2". Gain 1 sends nothing.
        If FRM_Main.ToolStripProgressBar1.Value > FRM_Main.Autogain_up_threshold Then  ' wenn Größer , Rote AAnzeige
            If FRM_Main.Autogain Then
                If FRM_Main.gain > 1 Then Send_Device("V" & FRM_Main.gain - 1)
            End If
        End If

        If FRM_Main.ToolStripProgressBar1.Value < FRM_Main.Autogain_down_threshold Then FRM_Main.ToolStripProgressBar1.ForeColor = Color.Red
        ' Below the lower threshold, one higher gain is requested, but only while it stays below
        ' LastAllowedGain from Return_UsableGains.
        If FRM_Main.ToolStripProgressBar1.Value < FRM_Main.Autogain_down_threshold Then
            If FRM_Main.Autogain Then
                If FRM_Main.gain < FRM_Main.LastAllowedGain Then Send_Device("V" & FRM_Main.gain + 1)
            End If
        End If
        ' A bar level exactly equal to either threshold leaves the colour unchanged from the
        ' previous reading.
        If FRM_Main.ToolStripProgressBar1.Value < FRM_Main.Autogain_up_threshold And FRM_Main.ToolStripProgressBar1.Value > FRM_Main.Autogain_down_threshold Then FRM_Main.ToolStripProgressBar1.ForeColor = Color.DarkBlue

        '---------------------------standart gain level adjust&black monster lamp


        If FRM_Main.ToolStripTextBox1.Text <> "" Then       '   laut wellenlämge eingegeben filter transmission berechnen 
            ' If the entered wavelength is inside the form's range, each of six filter rows
            ' flagged 1 in column 0 contributes its transmission. The column is (wavelength minus
            ' the row's start in column 1) / 10 + 3: start 400 at 520 nm gives column 15. Empty or
            ' out-of-range input gives factor 1.
            If CInt(FRM_Main.ToolStripTextBox1.Text) < FRM_Main.min_wavelength Or CInt(FRM_Main.ToolStripTextBox1.Text) > FRM_Main.max_wavelength Then
                filter_calc = 1.0
            Else
                filter_calc = 1.0
                For Loop_var = 0 To 5
                    If FRM_Main.Filter_array(Loop_var, 0) = 1 Then
                        filter_calc *= FRM_Main.Filter_array(Loop_var, (CInt(FRM_Main.ToolStripTextBox1.Text) - FRM_Main.Filter_array(Loop_var, 1)) / 10 + 3)

                    End If
                Next
                Math.Round(filter_calc, 6)
            End If
        Else
            filter_calc = 1.0
        End If


        ' uA readings above a per-detector limit raise message 11 and clear timer_active: 2000 for
        ' names starting "S1", 1000 for "I3".
        If prefix = "uA" Then
            If Left(FRM_Main.detector_name, 2) = "S1" And value > 2000 Then
                ERROR_Messages(FRM_Main.language, 11)
                timer_active = False
            End If
            If Left(FRM_Main.detector_name, 2) = "I3" And value > 1000 Then
                ERROR_Messages(FRM_Main.language, 11)
                timer_active = False
            End If
        End If

        ' Example: a reading of 100 with correction 0.5 and filter 0.8 becomes 100 / 0.4 = 250.
        value = value / (Correction_factor * filter_calc)

        If prefix = "nW" Or prefix = "nA" Then value = value

        ' Values are normalised to nano units: 2.5 uW becomes 2500, and milli units are multiplied
        ' by 1,000,000.
        If prefix = "uW" Or prefix = "uA" Then
            value = value * 1000
        End If

        If prefix = "mW" Or prefix = "mA" Then value = value * 1000000

        If prefix = "W" Or prefix = "A" Then value = value * 1000000000

        If Negtive_numbers Then value = value * (-1)

        '-----------------------autozeroing 


        If FRM_Main.AutoZero Then
            ' While the counter is positive, each reading is stored at index counter and the
            ' counter drops by one. If it starts at the array's upper bound N, indices N down to 1
            ' are filled. The sum over the whole array divided by N is then their mean as long as
            ' element 0 stays 0. Afterwards that mean is subtracted from every reading.
            If FRM_Main.AutoZeroCounter > 0 Then
                FRM_Main.AutoZeroArray(FRM_Main.AutoZeroCounter) = value
                FRM_Main.AutoZeroCounter -= 1
                If FRM_Main.AutoZeroCounter = 0 Then
                    FRM_Main.AutoZeroValue = 0
                    For Loop_var = 0 To FRM_Main.AutoZeroArray.GetUpperBound(0)
                        FRM_Main.AutoZeroValue += FRM_Main.AutoZeroArray(Loop_var)
                    Next
                    FRM_Main.AutoZeroValue /= FRM_Main.AutoZeroArray.GetUpperBound(0)
                End If
            Else
                value -= FRM_Main.AutoZeroValue
            End If
        End If

        '-----------------------autozeroing 
        '-----------------------averaging meassurements
        If (FRM_Main.averaging_mode) Then
            ' During warm-up, with acquisition_init = k, the result is ((k-1)·old + value)/k, the
            ' plain mean of the samples so far. From average_samples N onward it becomes an
            ' exponential average: N = 10 gives 0.9·old + 0.1·value.
            If acquisition_init < FRM_Main.average_samples Then
                average = ((acquisition_init - 1) * average_old + value) / acquisition_init
                acquisition_init += 1
            Else
                average = (FRM_Main.average_samples - 1) / FRM_Main.average_samples * average_old + value / FRM_Main.average_samples
            End If
            value = average
            average_old = average

        End If

        '-----------------------averaging meassurements



        If FRM_Main.Units = 1 Then
            ' The value is in nW, so dividing by 1,000,000 gives mW: 1,000,000 nW is 0 dBm and
            ' 1000 nW is -30 dBm. A zero value gives negative infinity here.
            value = 10 * Math.Log10(value / 1000000)
        End If

        '-----------------------update graph
        If FRM_Main.zg1.Visible Then FRM_Main.redraw_graph(value)
        '----------------------update graph
        Dim value_short As Double
        Dim digits As Double
        Dim digits_display As Integer
        '-----------------------update lcd

        If FRM_Main.lbl_powerdisplay.Visible Then
            If value > 0 Then
                ' digits_display is the count of integer digits. 2500 gives Log10 = 3.39, floor 3,
                ' plus 1 = 4, and so shows 2.5 µW. Values below 1 give 0 or less and stay in nW.
                digits = Math.Log10(value) '  Überprüfung wieviele Ziffer die Zahl hat  

            Else
                digits = Math.Log10(value * -1) '  Überprüfung wieviele Ziffer die Zahl hat 
            End If


            digits_display = Math.Floor(digits) + 1 '  Perfect cut of the digits
            If FRM_Main.Units = 0 Then      ' nW Einheit
                Select Case digits_display '   Skaliren auf Nachkommastelle abh. vom digits wert 
                    Case Is <= 3
                        value_short = value
                        prefix_short = "nW"
                    Case 4, 5, 6
                        value_short = value / 1000
                        prefix_short = "µW"
                    Case 7, 8, 9
                        value_short = value / 1000000
                        prefix_short = "mW"
                    Case 10, 11, 12
                        value_short = value / 1000000000
                        prefix_short = "W"
                End Select
            Else                ' dBm Einheit
                value_short = value
                prefix_short = "dBm"
            End If

            ' Beyond ±1000 dBm, including negative infinity from a zero reading, the display shows
            ' a signed infinity symbol instead of a number.
            If prefix_short = "dBm" And (value > 1000 Or value < -1000) Then
                If value < -1000 Then
                    FRM_Main.lbl_powerdisplay.Text = "- "
                Else
                    FRM_Main.lbl_powerdisplay.Text = "  "
                End If
                FRM_Main.lbl_powerdisplay.Text += "∞ " & prefix_short
                FRM_Main.SetSize_LCD()
            Else
                FRM_Main.lbl_powerdisplay.Text = Math.Round(value_short, 2) & prefix_short
                FRM_Main.SetSize_LCD()

            End If
        End If

    End Sub


    ''' <summary>
    ''' Each info line is recognised by its leading text. "Detector:" lines also fill the detector
    ''' name and wavelength limits. For "Detector:400nm-1100nm" the minimum is the text from
    ''' position 10 up to the first "nm" ("400"). The maximum is the text after "-" up to the first
    ''' "nm" at or after position 16 ("1100"). The form then re-checks its wavelength range.
    ''' </summary>
    Sub Return_OPMInfo(ByVal Info As String)

        If Left(Info, 3) = "TZA" Then
            FRM_Info.Lbl_Info_Device.Text = Info
        End If
        If Left(Info, 3) = "OPM" Then
            FRM_Info.Lbl_Info_Device.Text = Info
        End If
        If Left(Info, 7) = "Serial:" Then
            FRM_Info.Lbl_Info_Serial.Text = Mid(Info, 8, 5)
        End If
        If Left(Info, 20) = "DateofManufacturing:" Then
            FRM_Info.Lbl_Info_DOF.Text = Mid(Info, 21, 10)
        End If
        If Left(Info, 9) = "Detector:" Then
            FRM_Main.detector_name = Mid(Info, 10, 6)
            FRM_Main.min_wavelength_Detector = Mid(Info, 10, InStr(Info, "nm") - 10)
            FRM_Main.max_wavelength_Detector = Mid(Info, InStr(Info, "-") + 1, InStr(16, Info, "nm") - InStr(Info, "-") - 1)
            FRM_Info.Lbl_Info_Det.Text = FRM_Main.min_wavelength_Detector & "nm - " & FRM_Main.max_wavelength_Detector & "nm"
            FRM_Main.check_minmax_wavelenth()
        End If

    End Sub

    '===============================================================================================================
    '   Rückgabe der einzustellenden Bandbreite
    '
    '===============================================================================================================

    Sub Return_Bandwith(ByVal Bandwith As String)

        ' Like Return_Gain, accepts the reply with or without "OK", sets Bandwidth to 1 through 4,
        ' and rebuilds the status label after its first space; unknown replies are ignored.
        Select Case Bandwith

            Case "B1" & vbLf & vbCr, "B1OK" & vbLf & vbCr
                FRM_Main.KHzToolStripMenuItem.Checked = True
                FRM_Main.KHzToolStripMenuItem1.Checked = False
                FRM_Main.HzToolStripMenuItem.Checked = False
                FRM_Main.HzToolStripMenuItem1.Checked = False
                FRM_Main.Bandwidth = 1
                FRM_Main.ToolStripStatusLabel3.Text = Left(FRM_Main.ToolStripStatusLabel3.Text, FRM_Main.ToolStripStatusLabel3.Text.IndexOf(" ") + 1) & "10KHz"
            Case "B2" & vbLf & vbCr, "B2OK" & vbLf & vbCr
                FRM_Main.KHzToolStripMenuItem.Checked = False
                FRM_Main.KHzToolStripMenuItem1.Checked = True
                FRM_Main.HzToolStripMenuItem.Checked = False
                FRM_Main.HzToolStripMenuItem1.Checked = False
                FRM_Main.Bandwidth = 2
                FRM_Main.ToolStripStatusLabel3.Text = Left(FRM_Main.ToolStripStatusLabel3.Text, FRM_Main.ToolStripStatusLabel3.Text.IndexOf(" ") + 1) & "1KHz"
            Case "B3" & vbLf & vbCr, "B3OK" & vbLf & vbCr
                FRM_Main.KHzToolStripMenuItem.Checked = False
                FRM_Main.KHzToolStripMenuItem1.Checked = False
                FRM_Main.HzToolStripMenuItem.Checked = True
                FRM_Main.HzToolStripMenuItem1.Checked = False
                FRM_Main.Bandwidth = 3
                FRM_Main.ToolStripStatusLabel3.Text = Left(FRM_Main.ToolStripStatusLabel3.Text, FRM_Main.ToolStripStatusLabel3.Text.IndexOf(" ") + 1) & "100Hz"
            Case "B4" & vbLf & vbCr, "B4OK" & vbLf & vbCr
                FRM_Main.KHzToolStripMenuItem.Checked = False
                FRM_Main.KHzToolStripMenuItem1.Checked = False
                FRM_Main.HzToolStripMenuItem.Checked = False
                FRM_Main.HzToolStripMenuItem1.Checked = True
                FRM_Main.Bandwidth = 4
                FRM_Main.ToolStripStatusLabel3.Text = Left(FRM_Main.ToolStripStatusLabel3.Text, FRM_Main.ToolStripStatusLabel3.Text.IndexOf(" ") + 1) & "10Hz"
        End Select
    End Sub

    '===============================================================================================================
    '   Zerosetting
    '
    '===============================================================================================================

    Sub Return_Autozero(ByVal Status As String)
        ' AOK only toggles the two menu checks. ROK also re-enables all six gain levels and resets
        ' LastAllowedGain to 6, undoing any limit from Return_UsableGains.
        If Status = "AOK" & vbLf & vbCr Then
            FRM_Main.AutonullToolStripMenuItem.Checked = True
            FRM_Main.AutonullResetToolStripMenuItem.Checked = False
        End If
        If Status = "ROK" & vbLf & vbCr Then
            FRM_Main.AutonullToolStripMenuItem.Checked = False
            FRM_Main.AutonullResetToolStripMenuItem.Checked = True

            FRM_Main.Level1ToolStripMenuItem.Enabled = True
            FRM_Main.Level2ToolStripMenuItem.Enabled = True
            FRM_Main.Level3ToolStripMenuItem.Enabled = True
            FRM_Main.Level4ToolStripMenuItem.Enabled = True
            FRM_Main.Level5ToolStripMenuItem.Enabled = True
            FRM_Main.Level6ToolStripMenuItem.Enabled = True
            FRM_Main.LastAllowedGain = 6
        End If
    End Sub

    Sub Return_Invert(ByVal Status As String)
        ' Each state is accepted in two reply forms, the acknowledgement (NOK/COK) and the query
        ' answer (F0/F1).
        If Status = "NOK" & vbLf & vbCr Or Status = "F0" & vbLf & vbCr Then
            FRM_Main.NoninvertingToolStripMenuItem.Checked = True
            FRM_Main.InvertingToolStripMenuItem.Checked = False
        End If
        If Status = "COK" & vbLf & vbCr Or Status = "F1" & vbLf & vbCr Then
            FRM_Main.InvertingToolStripMenuItem.Checked = True
            FRM_Main.NoninvertingToolStripMenuItem.Checked = False
        End If
    End Sub

    Sub Return_LambdaCorrection(ByVal Correction As String)
        ' Drops the first three characters and the trailing LF CR: an 11-character reply leaves
        ' the 6 characters from position 4. The parsed number becomes the divisor used by
        ' Return_Measure.
        Correction = Mid(Correction, 4, Len(Correction) - 5)
        Correction_factor = FRM_Main.double_parser(Correction)
        break = False
    End Sub

    Sub Return_Detektor_Error(ByVal Err As String)
        ' The message appears only on the first DETERR of an episode, but the form is greyed out
        ' on every one.
        If Left(Err, 6) = "DETERR" Then
            If DET_ERR = False Then
                ERROR_Messages(FRM_Main.language, 3)

            End If
            FRM_Main.grey_out(0)
            DET_ERR = True
        End If

        ' Recovery repeats part of the start-up: the "$I" command, then the stored wavelength. It
        ' then re-enables the form and shows message 6 on every DETOK.
        If Left(Err, 5) = "DETOK" Then
            Send_Device("$I")
            Sleep(100)
            Send_Wavelength(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dortetor Engineering\OPM500", "Lambda", "500"))
            FRM_Main.grey_out(1)
            ERROR_Messages(FRM_Main.language, 6)

            DET_ERR = False
        End If

    End Sub

    ''' <summary>
    ''' All six levels are disabled, then the digits "1" to "6" are looked for in order, enabling
    ''' each one found. The first missing digit k+1 sets LastAllowedGain to k, and a current gain
    ''' above that is lowered with "V" &amp; k. For "1234" levels 1 to 4 are enabled,
    ''' LastAllowedGain becomes 4, and gain 6 sends "V4". A gap stops the scan, so "1356" enables
    ''' only level 1.
    ''' </summary>
    Sub Return_UsableGains(ByVal Gains As String)
        FRM_Main.Level1ToolStripMenuItem.Enabled = False
        FRM_Main.Level2ToolStripMenuItem.Enabled = False
        FRM_Main.Level3ToolStripMenuItem.Enabled = False
        FRM_Main.Level4ToolStripMenuItem.Enabled = False
        FRM_Main.Level5ToolStripMenuItem.Enabled = False
        FRM_Main.Level6ToolStripMenuItem.Enabled = False
        Dim loop_gain As Integer = 0
        For loop_gain = 0 To 5
            Try
                If Gains.IndexOf(CStr(loop_gain + 1)) < 0 Then
                    FRM_Main.LastAllowedGain = loop_gain
                    ' When digit "1" itself is missing, LastAllowedGain is 0 and any current gain
                    ' sends "V0".
                    If FRM_Main.gain > FRM_Main.LastAllowedGain Then Send_Device("V" & (FRM_Main.LastAllowedGain))
                    FRM_Main.AutonullToolStripMenuItem.Checked = True
                    FRM_Main.AutonullResetToolStripMenuItem.Checked = False
                    Exit Sub
                Else
                    Select Case loop_gain
                        Case 0
                            FRM_Main.Level1ToolStripMenuItem.Enabled = True
                        Case 1
                            FRM_Main.Level2ToolStripMenuItem.Enabled = True
                        Case 2
                            FRM_Main.Level3ToolStripMenuItem.Enabled = True
                        Case 3
                            FRM_Main.Level4ToolStripMenuItem.Enabled = True
                        Case 4
                            FRM_Main.Level5ToolStripMenuItem.Enabled = True
                        Case 5
                            FRM_Main.Level6ToolStripMenuItem.Enabled = True
                    End Select
                End If
            Catch ex As Exception
            End Try
        Next
        ' Reached only when all six digits are present; LastAllowedGain is then left at its
        ' earlier value.
        FRM_Main.AutonullToolStripMenuItem.Checked = True
        FRM_Main.AutonullResetToolStripMenuItem.Checked = False


    End Sub


End Module
