Module MOD_Timer

    '
    ' Declares the API calls:
    '
    Private Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    Private Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short
    '
    ' Declares the constants for the timer:
    '
    Public termination As Boolean = False
    Public break As Boolean = False                             ' TRUE: an program break occured that affects the error display
    Public Interval As Long                                     ' Sampling interval [ms]
    Public timer_active As Boolean                              ' TRUE = timer is active

    '-------------------------------------------------------------------------------------
    ' Timer settings
    '-------------------------------------------------------------------------------------
    Sub acquisition_timer()
        '
        ' Declares the variables for the timer:
        '
        Dim Ticks As Long
        Dim s_time As Long
        Dim ctime As Long                                       ' Timer value [ms]
        Dim smp_time As Long
        Dim startime As Long
        '
        ' Get the timer frequency:
        '
        QueryPerformanceFrequency(Ticks)

        Do
            ' If data acquisition is not active, leave time for GUI
            If timer_active = True Then
                ctime = Interval                                ' Measure the time of current data block
                smp_time = Interval                             ' Saves the interval to detect a change while waiting
                If ctime < FRM_Main.min_sampling_rate Then ctime = FRM_Main.min_sampling_rate
                ' Converts milliseconds to counter ticks, e.g. 100 ms at 10,000,000 ticks per
                ' second gives 1,000,000 ticks.
                s_time = ctime * Ticks / 1000

                QueryPerformanceCounter(startime)               '  Initial value of the tick counter
                startime = startime + s_time                    ' Time when next data block will be processed
                If ctime <= 500 Then
                    ' Sleeps one millisecond short so the spin below hits the deadline exactly.
                    Threading.Thread.Sleep(CInt(ctime - 1))
                Else
                    ' Sleeps in 500 ms steps so a changed interval or termination is noticed
                    ' within 500 ms.
                    Do
                        Threading.Thread.Sleep(500)
                        ctime = ctime - 500
                    Loop Until ctime < 500 Or Interval <> smp_time Or termination
                    If ctime < 500 And ctime > 1 Then Sleep(CInt(ctime - 1))
                End If
                '
                ' Process the data block be processed
                '
                If ctime <= 500 Then
                    ' Spins on the counter until the deadline, reusing s_time for the current
                    ' count.
                    Do : QueryPerformanceCounter(s_time) : Loop Until s_time > startime
                    If break = False Then Send_Device("$E")     ' Send data request to the OPM
                End If
            Else
                Threading.Thread.Sleep(100)                     ' Sleep until measurement is started again
            End If
        Loop While termination = False
    End Sub

End Module
