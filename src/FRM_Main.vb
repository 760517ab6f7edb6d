<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields stay Nothing until something assigns them, so no field initializer below
    ''' can use these controls; once a field is assigned, any Handles clause on it attaches to the
    ''' new control.
    ''' </summary>
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ÖffnenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SpeichernToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DruckenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents KopierenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DateiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ÖffnenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SpeichernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpeichernunterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DruckenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SeitenansichtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BeendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HilfeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InhaltToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SuchenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents VerstärkungToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Level1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Level2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Level3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Level4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Level5ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ErfassungToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EinzelsequenzToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WiederholuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StopToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BearbeitenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents KopierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EinstellungenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DruckvorschauToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents TZAInfoToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel


    ''' <summary>
    ''' VB array bounds are inclusive upper bounds, so this allocates 7 rows (0 to 6) by 205 columns
    ''' (0 to 204), 1435 Doubles, all 0.0 until written.
    ''' </summary>
    Public Filter_array(6, 204) As Double


    '--------- settings FILE ----------
    Public repeat_xwidth As Integer
    ''' <summary>
    ''' Settings fields without an initializer start at the VB defaults: False for Booleans and 0
    ''' for Integers, so gain, Bandwidth and average_samples are all 0 until loaded.
    ''' </summary>
    Public begin_zero As Boolean
    Public time_delay As Integer
    Public delay_display As Integer
    Public Autogain As Boolean
    Public gain As Integer
    Public Bandwidth As Integer
    Public average_samples As Integer
    ''' <summary>
    ''' The explicit False matches the Boolean default, so removing the initializer would not change
    ''' the starting value.
    ''' </summary>
    Public averaging_mode As Boolean = False
    ''' <summary>
    ''' language has no initializer, so it is Nothing rather than a string until assigned, and
    ''' calling a String method on it first throws NullReferenceException.
    ''' </summary>
    Public language As String
    '----------------------------------


    Public context_menue_autoscale As Boolean = True
    ''' <summary>
    ''' Starts as the opposite of context_menue_autoscale; only these initial values pair the two
    ''' flags, so nothing here keeps them opposite once one is changed.
    ''' </summary>
    Public context_menue_manuellscale As Boolean = False
    Public detector_name As String

    ''' <summary>
    ''' The plot range of 0 to 1600 is set on its own and is independent of the detector range
    ''' below.
    ''' </summary>
    Public min_wavelength As Integer = 0      'plot range
    Public max_wavelength As Integer = 1600

    ''' <summary>
    ''' Both detector bounds start at 0, so until they are assigned the detectable range is the
    ''' single value 0, and default_wavelength (500) lies outside it.
    ''' </summary>
    Public min_wavelength_Detector As Integer = 0      'detectable range of  the connected detector
    Public max_wavelength_Detector As Integer = 0

    Public Zero_samples As Integer

    ''' <summary>
    ''' AutoZeroCounter starts at 0 and AutoZeroBlink at False.
    ''' </summary>
    Public AutoZero As Boolean = False
    Public AutoZeroCounter As Integer = 0
    ''' <summary>
    ''' AutoZeroArray is declared without a size, so it is Nothing until ReDim or an assignment
    ''' gives it elements; indexing it first throws NullReferenceException.
    ''' </summary>
    Public AutoZeroArray() As Double
    Public AutoZeroValue As Double
    Public AutoZeroBlink As Boolean = False

    Public Units As Integer
    ''' <summary>
    ''' LastAllowedGain starts at 6 while gain starts at 0.
    ''' </summary>
    Public LastAllowedGain As Integer = 6

    ''' <summary>
    ''' The private state here starts at defaults: Modus_scroll and Modus_repeat are False,
    ''' File_Path is Nothing, and File_FilterIndex and Device_Comm_Status are 0.
    ''' </summary>
    Private Modus_scroll As Boolean
    Private File_Path As String
    Private File_FilterIndex As Integer
    ''' <summary>
    ''' This initializer runs before the constructor calls InitializeComponent, so it captures the
    ''' form's default client width, not the width set in the designer. Moving the assignment into
    ''' the constructor after InitializeComponent would change the stored value.
    ''' </summary>
    Private Form_width_init As Long = Me.ClientSize.Width
    Private Device_Comm_Status As Integer
    ''' <summary>
    ''' Unlike the Boolean flags around it, this one starts True.
    ''' </summary>
    Private context_menue_show_val As Boolean = True
    Private Modus_repeat As Boolean
    ''' <summary>
    ''' Filter_counter starts at 1, not 0.
    ''' </summary>
    Private Filter_counter As Integer = 1
    ''' <summary>
    ''' interval_loop_set and interval_loop_counter both start at 0, and interval_loop_block starts
    ''' False.
    ''' </summary>
    Private interval_loop_set As Integer
    Private interval_loop_counter As Integer
    Private interval_loop_block As Boolean = False

    '------------constants ------------
    Public min_sampling_rate As Integer = 30
    ''' <summary>
    ''' These are Public fields, not Const, so any code holding the form can change them at run time
    ''' despite the constants heading.
    ''' </summary>
    Public min_graph_width As Integer = 10
    Public max_inputbuffer As Integer = 1000
    ''' <summary>
    ''' The alert threshold equals max_inputbuffer (1000), and the disarm threshold is half of it
    ''' (500).
    ''' </summary>
    Public threshold_inputbuffer_alert As Integer = 1000
    Public threshold_inputbuffer_disarm As Integer = 500


    Public default_wavelength As Integer = 500
    Public default_samplingrate_graph As Integer = 100
    Public default_samplingrate_LCD As Integer = 100
    Public default_graph_width As Integer = 10

    ''' <summary>
    ''' The up threshold (90) and the down threshold (8) leave a wide band between them in which
    ''' neither is reached.
    ''' </summary>
    Public Autogain_up_threshold As Integer = 90
    Public Autogain_down_threshold As Integer = 8

    ''' <summary>
    ''' VB runs all field initializers above, including Form_width_init, before this body, so every
    ''' initialized field already holds its value when InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is left Nothing when no container was created, so the check avoids a
        ' NullReferenceException; container-owned components are disposed only on the explicit
        ' path, not from a finalizer.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base Dispose runs whether disposing is True or False, so the Form's own cleanup is
        ' never skipped.
        MyBase.Dispose(disposing)
    End Sub

End Class
