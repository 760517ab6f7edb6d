''' <summary>
''' Supplies every user-visible string of the program in German, English or Chinese, chosen by a
''' language code. The private Translate helper receives all three versions of a text and returns
''' one, and every public member routes its strings through it. language_change writes the strings
''' straight into controls of four windows. CON_Status, ERROR_Messages and Context_menue_fill map a
''' numeric code to a text and either return it or show it in a message box. The module keeps no
''' state of its own, so the language code has to be passed in again on each call.
''' </summary>
Module MOD_Language

    '===============================================================================================================
    '   Texts of the windows in German (DE), English (EN) and Chinese (CN). Any other code gives English.
    '===============================================================================================================

    Private Function Translate(ByVal language As String, ByVal DE As String, ByVal EN As String, ByVal CN As String) As String
        ' Only "DE" and "CN" select their column; "EN", Nothing and every other code fall to the
        ' English text, so a listed text is never lost through an unknown language code.
        Select Case language
            Case "DE"
                Return DE
            Case "CN"
                Return CN
            Case Else
                Return EN
        End Select
    End Function

    '===============================================================================================================
    '   Sets the texts of one window: "MAIN", "MSCALE", "PREF", "INFO", or "ALL" for every window
    '===============================================================================================================

    Sub language_change(ByVal language As String, ByVal form As String)

        ' The four If blocks are independent rather than ElseIf, so "ALL" matches each one and
        ' updates all four windows in turn. A form name that matches none, such as "MAIN " with a
        ' trailing space, changes nothing and raises no error.
        If form = "MAIN" Or form = "ALL" Then
            ' With FRM_Main refers to the form's default instance, so the texts land on the window
            ' reached through that name.
            With FRM_Main
                ' An ampersand marks the next letter as the item's access key, shown underlined
                ' and reached with Alt. The Chinese texts put a Latin key letter in brackets after
                ' the word. The key can differ between languages, e.g. D for Drucken and P for
                ' Print.
                .DateiToolStripMenuItem.Text = Translate(language, "&Datei", "&File", "文件(&F)")
                .ÖffnenToolStripMenuItem.Text = Translate(language, "Ö&ffnen", "O&pen", "打开(&O)")
                .SpeichernToolStripMenuItem.Text = Translate(language, "&Speichern", "&Save", "保存(&S)")
                .SpeichernunterToolStripMenuItem.Text = Translate(language, "Speichern &unter", "Save &as", "另存为(&A)")
                .ExportierenToolStripMenuItem.Text = Translate(language, "Exportieren", "Export", "导出")
                .DruckenToolStripMenuItem.Text = Translate(language, "&Drucken", "&Print", "打印(&P)")
                .DruckvorschauToolStripMenuItem.Text = Translate(language, "Seite einrichten", "Page setup", "页面设置")
                .SeitenansichtToolStripMenuItem.Text = Translate(language, "Seiten&ansicht", "&Preview", "打印预览(&V)")
                .BeendenToolStripMenuItem.Text = Translate(language, "&Beenden", "&Exit", "退出(&X)")
                .BearbeitenToolStripMenuItem.Text = Translate(language, "&Bearbeiten", "&Edit", "编辑(&E)")
                .KopierenToolStripMenuItem.Text = Translate(language, "&Kopieren", "&Copy", "复制(&C)")
                .EinstellungenToolStripMenuItem.Text = Translate(language, "Einstellungen", "Preferences", "首选项")
                .ErfassungToolStripMenuItem.Text = Translate(language, "Erfassung", "Acquisition", "采集")
                .EinzelsequenzToolStripMenuItem.Text = Translate(language, "Logger-Modus", "Logger Mode", "记录模式")
                .ScrollModeToolStripMenuItem.Text = Translate(language, "Scroll-Modus", "Scroll Mode", "滚动模式")
                .WiederholuToolStripMenuItem.Text = Translate(language, "Wiederholmodus", "Repeat Mode", "重复模式")
                .StopToolStripMenuItem.Text = Translate(language, "Stopp", "Stop", "停止")
                .LöschenToolStripMenuItem.Text = Translate(language, "Graph löschen", "Clear Graph", "清除图表")
                .VerstärkungToolStripMenuItem.Text = Translate(language, "Verstärkung", "Gain", "增益")
                ' The six gain levels keep their number in every language; only the word before it
                ' is translated.
                .Level1ToolStripMenuItem.Text = Translate(language, "Stufe 1", "Level 1", "等级 1")
                .Level2ToolStripMenuItem.Text = Translate(language, "Stufe 2", "Level 2", "等级 2")
                .Level3ToolStripMenuItem.Text = Translate(language, "Stufe 3", "Level 3", "等级 3")
                .Level4ToolStripMenuItem.Text = Translate(language, "Stufe 4", "Level 4", "等级 4")
                .Level5ToolStripMenuItem.Text = Translate(language, "Stufe 5", "Level 5", "等级 5")
                .Level6ToolStripMenuItem.Text = Translate(language, "Stufe 6", "Level 6", "等级 6")
                .AutogainToolStripMenuItem.Text = Translate(language, "Automatische Verstärkung", "Auto gain", "自动增益")
                .BandwidthToolStripMenuItem.Text = Translate(language, "Bandbreite", "Bandwidth", "带宽")
                .FilterToolStripMenuItem.Text = Translate(language, "Filter", "Filter", "滤光片")
                .LoadFilterToolStripMenuItem.Text = Translate(language, "Filter laden", "Load Filter", "加载滤光片")
                .DeleteFilterToolStripMenuItem.Text = Translate(language, "Filter entfernen", "Delete Filter", "删除滤光片")
                .NoFilterToolStripMenuItem.Text = Translate(language, "Kein Filter", "No Filter", "无滤光片")
                .OptionsToolStripMenuItem.Text = Translate(language, "Optionen", "Options", "选项")
                .AutonullToolStripMenuItem.Text = Translate(language, "Autonull", "Autonull", "自动调零")
                .AutonullResetToolStripMenuItem.Text = Translate(language, "Autonull - Zurücksetzen", "Autonull - Reset", "自动调零 - 复位")
                .InvertingToolStripMenuItem.Text = Translate(language, "Invertierend", "Inverting", "反相")
                .NoninvertingToolStripMenuItem.Text = Translate(language, "Nicht invertierend", "Noninverting", "同相")
                .HilfeToolStripMenuItem.Text = Translate(language, "&Hilfe", "&Help", "帮助(&H)")
                .InhaltToolStripMenuItem.Text = Translate(language, "&Inhalt", "C&ontents", "目录(&C)")
                .IndexToolStripMenuItem.Text = Translate(language, "I&ndex", "&Index", "索引(&I)")
                .SuchenToolStripMenuItem.Text = Translate(language, "&Suchen", "&Search", "搜索(&S)")
                .InfoToolStripMenuItem.Text = Translate(language, "Inf&o...", "Inf&o...", "关于(&A)...")
                .TZAInfoToolStripMenuItem1.Text = Translate(language, "OPM-Info", "OPM Info", "OPM 信息")

                ' tool bar: the texts are the tooltips of the buttons
                .ÖffnenToolStripButton.Text = Translate(language, "Öffnen", "Open", "打开")
                .SpeichernToolStripButton.Text = Translate(language, "Speichern", "Save", "保存")
                .DruckenToolStripButton.Text = Translate(language, "Drucken", "Print", "打印")
                .KopierenToolStripButton.Text = Translate(language, "Kopieren", "Copy", "复制")
                ' The numbered buttons repeat the wording of the matching menu items (Logger,
                ' Repeat, Scroll, Stop, Clear Graph). Changing one wording without the other makes
                ' the tooltip and the menu disagree.
                .ToolStripButton1.Text = Translate(language, "Logger-Modus", "Logger Mode", "记录模式")
                .ToolStripButton2.Text = Translate(language, "Wiederholmodus", "Repeat Mode", "重复模式")
                .ToolStripButton7.Text = Translate(language, "Scroll-Modus", "Scroll Mode", "滚动模式")
                .ToolStripButton4.Text = Translate(language, "Stopp", "Stop", "停止")
                .ToolStripButton3.Text = Translate(language, "Graph löschen", "Clear Graph", "清除图表")
                .ToolStripButton5.Text = Translate(language, "Graph", "Graph", "图表")
                .ToolStripButton6.Text = Translate(language, "Anzeige", "Display", "数值显示")
                .ToolStripButton8.Text = Translate(language, "Mittelwertbildung", "Averaging", "平均")
                .ToolStripButton9.Text = Translate(language, "Nullfunktion", "Zero Function", "归零功能")
                .ToolStripLabel1.Text = Translate(language, "Wellenlänge:", "Wavelength:", "波长:")
                .ToolStripLabel3.Text = Translate(language, "Abtastperiode", "Sampling Period", "采样周期")

                ' status bar: Return_Gain and Return_Bandwith append the level after the first space
                .ToolStripStatusLabel2.Text = Translate(language, "Verstärkung: ", "Gain: ", "增益: ")
                .ToolStripStatusLabel3.Text = Translate(language, "Bandbreite: ", "Bandwidth: ", "带宽: ")

                ' graph: the last two characters of the Y axis title are the unit
                .zg1.GraphPane.Title.Text = Translate(language, "Optische Leistung", "Optical Power", "光功率")
                .zg1.GraphPane.XAxis.Title.Text = Translate(language, "Messpunkte", "Samples", "采样点")
                ' When Units is 1, the title is a fixed "dBm" in every language. Any other value,
                ' 0 included, gives the translated power title in nW.
                If .Units = 1 Then
                    .zg1.GraphPane.YAxis.Title.Text = "dBm"
                Else
                    .zg1.GraphPane.YAxis.Title.Text = Translate(language, "Leistung nW", "Power nW", "功率 nW")
                End If
                ' Setting titles on the GraphPane does not repaint the control. Invalidate
                ' requests a redraw, so the new titles appear at once rather than with the next
                ' repaint.
                .zg1.Invalidate()
            End With
        End If

        If form = "MSCALE" Or form = "ALL" Then
            With FRM_MScale
                .Text = Translate(language, "Y-Achse", "Y-Axis", "Y 轴")
                ' Min, Max and, further down, OK read the same in every language, so they are set
                ' directly without Translate.
                .Lbl_Min.Text = "Min"
                .Lbl_Max.Text = "Max"
                .Btn_OK.Text = Translate(language, "Fertig", "Finished", "完成")
            End With
        End If

        If form = "PREF" Or form = "ALL" Then
            With FRM_Preferences
                .Text = Translate(language, "Einstellungen", "Preferences", "首选项")
                .Group_YAxis.Text = Translate(language, "Y-Achse", "Y-Axis", "Y 轴")
                .CHK_set_beginzero.Text = Translate(language, "Bei Null beginnen", "Start at zero", "从零开始")
                .Pref_Radio_unit_W.Text = Translate(language, "Einheit: W", "Unit: W", "单位: W")
                .Pref_Radio_unit_dBm.Text = Translate(language, "Einheit: dBm", "Unit: dBm", "单位: dBm")
                .Group_XAxis.Text = Translate(language, "X-Achse", "X-Axis", "X 轴")
                ' This label and the sample-rate label of the LCD group below share their wording.
                ' They belong to different groups, so the graph and the display each carry their
                ' own delay setting.
                .Lbl_XAxis_Graphwidth.Text = Translate(language, "Graphbreite (Wiederholmodus)", "Graph width (Repeat mode)", "图表宽度（重复模式）")
                .Lbl_XAxis_Samplerate.Text = Translate(language, "Zeit zwischen zwei Messungen", "Time delay between sampling", "采样间隔时间")
                .Group_LCDdisplay.Text = Translate(language, "LCD-Anzeige", "LCD Display", "数值显示")
                .Lbl_LCD_samplerate.Text = Translate(language, "Zeit zwischen zwei Messungen", "Time delay between sampling", "采样间隔时间")
                .Group_Language.Text = Translate(language, "Sprache", "Language", "语言")
                .Lbl_Language_Language.Text = Translate(language, "Sprache", "Language", "语言")
                .Group_Averaging.Text = Translate(language, "Mittelwertbildung", "Averaging", "平均")
                .Lbl_Average.Text = Translate(language, "Anzahl der Messwerte für den Mittelwert", "Number of samples to average", "平均的采样数")
                .GroupZero.Text = Translate(language, "Nullpunkt", "Set Zero", "归零")
                .Lbl_Zero.Text = Translate(language, "Anzahl der Messwerte für den Nullwert", "Number of samples to average for zero value", "计算零点的平均采样数")
                .BTN_set_OK.Text = "OK"
                .BTN_Set_Cancel.Text = Translate(language, "Abbrechen", "Cancel", "取消")
            End With
        End If

        If form = "INFO" Or form = "ALL" Then
            With FRM_Info
                .Text = Translate(language, "OPM-Info", "OPM Info", "OPM 信息")
                .Lbl_Caption_Device.Text = Translate(language, "Gerät:", "Device:", "设备:")
                .Lbl_Caption_Serial.Text = Translate(language, "Seriennummer:", "Serial number:", "序列号:")
                .Lbl_Caption_DOF.Text = Translate(language, "Herstellungsdatum:", "Date of manufacturing:", "生产日期:")
                .Lbl_Caption_Det.Text = Translate(language, "Detektor:", "Detector:", "探测器:")
                .Btn_Close.Text = Translate(language, "Schließen", "Close", "关闭")
            End With
        End If

    End Sub

    '===============================================================================================================
    '   Connection status for the status bar, with the codes of OpenDevice
    '===============================================================================================================

    Function CON_Status(ByVal language As String, ByVal status As Integer) As String
        ' Codes 1 to 5 each name one port setting that failed, 6 means connected and 8 a failed
        ' write or close. Code 7 and any value not listed return an empty string, so the status
        ' text is blank for them.
        Select Case status
            Case 0
                Return Translate(language, "OPM500 nicht gefunden", "OPM500 not found", "未找到 OPM500")
            Case 1
                Return Translate(language, "Fehler: Baudrate", "Error: baud rate", "错误: 波特率")
            Case 2
                Return Translate(language, "Fehler: Datenformat", "Error: data characteristics", "错误: 数据格式")
            Case 3
                Return Translate(language, "Fehler: Flusssteuerung", "Error: flow control", "错误: 流控制")
            Case 4
                Return Translate(language, "Fehler: Timeouts", "Error: timeouts", "错误: 超时")
            Case 5
                Return Translate(language, "Fehler: Ereigniszeichen", "Error: event characters", "错误: 事件字符")
            Case 6
                Return Translate(language, "OPM500 verbunden", "OPM500 connected", "OPM500 已连接")
            Case 8
                Return Translate(language, "Fehler: Schreiben oder Schließen", "Error: write or close failed", "错误: 写入或关闭失败")
            Case Else
                Return ""
        End Select
    End Function

    '===============================================================================================================
    '   Messages to the user
    '===============================================================================================================

    Sub ERROR_Messages(ByVal language As String, ByVal number As Integer)
        ' Declared without a value; each handled case assigns it before MsgBox is reached.
        Dim message As String

        ' Codes 7 and 9 share the too-low wavelength text, and 8 and 10 share the too-high one.
        ' Number 5 has no case of its own.
        Select Case number
            Case 1
                message = Translate(language, "Die Messung konnte nicht gespeichert werden.", "The measurement could not be saved.", "无法保存测量数据。")
            Case 2
                message = Translate(language, "Die Datei konnte nicht gelesen werden.", "The file could not be read.", "无法读取文件。")
            Case 3
                message = Translate(language, "Detektorfehler: Bitte Detektor und Verbindung prüfen.", "Detector error: please check the detector and its connection.", "探测器错误: 请检查探测器及其连接。")
            Case 4
                message = Translate(language, "Alle fünf Filterplätze sind belegt. Bitte zuerst einen Filter entfernen.", "All five filter slots are in use. Please delete a filter first.", "五个滤光片位置均已占用。请先删除一个滤光片。")
            Case 6
                message = Translate(language, "Der Detektor arbeitet wieder.", "The detector works again.", "探测器已恢复正常。")
            Case 7, 9
                message = Translate(language, "Die Wellenlänge liegt unter dem zulässigen Bereich und wurde auf das Minimum gesetzt.", "The wavelength was below the allowed range and was set to the minimum.", "波长低于允许范围，已设为最小值。")
            Case 8, 10
                message = Translate(language, "Die Wellenlänge liegt über dem zulässigen Bereich und wurde auf das Maximum gesetzt.", "The wavelength was above the allowed range and was set to the maximum.", "波长高于允许范围，已设为最大值。")
            Case 11
                message = Translate(language, "Der Strom liegt über dem Messbereich des Detektors. Die Erfassung wurde angehalten.", "The current is above the range of the detector. Acquisition was stopped.", "电流超出探测器量程，采集已停止。")
            Case Else
                ' Leaving here keeps MsgBox from running while message is still unassigned, so 0,
                ' 5 or any unknown number shows no box at all.
                Exit Sub
        End Select

        ' MsgBox is modal: the caller waits here until the user closes the box, which shows an
        ' exclamation icon and "OPM500" as its title.
        MsgBox(message, MsgBoxStyle.Exclamation, "OPM500")
    End Sub

    '===============================================================================================================
    '   Items of the graph's context menu: column 1 Name, column 2 Tag, column 3 Text
    '===============================================================================================================

    Function Context_menue_fill(ByVal language As String, ByVal item As Integer, ByVal column As Integer) As String
        ' Both values start empty, so an item number outside 1 to 11 returns an empty string for
        ' every column.
        Dim tag As String = ""
        Dim caption As String = ""

        Select Case item
            Case 1
                ' The tag is the same in every language and only the caption is translated, so the
                ' tag stays a fixed key for the item while its visible text changes.
                tag = "Copy"
                caption = Translate(language, "Kopieren", "Copy", "复制")
            Case 2
                tag = "page_setup"
                caption = Translate(language, "Seite einrichten...", "Page Setup...", "页面设置...")
            Case 3
                tag = "print"
                caption = Translate(language, "Drucken...", "Print...", "打印...")
            Case 4
                tag = "save_as"
                caption = Translate(language, "Bild speichern unter...", "Save Image As...", "图像另存为...")
            Case 5
                tag = "set_default"
                caption = Translate(language, "Standardskalierung", "Set Scale to Default", "恢复默认比例")
            Case 6
                tag = "show_val"
                caption = Translate(language, "Punktwerte anzeigen", "Show Point Values", "显示数据点值")
            Case 7
                tag = "undo_all"
                caption = Translate(language, "Zoom/Verschieben ganz zurücknehmen", "Undo All Zoom/Pan", "撤销全部缩放/平移")
            Case 8
                tag = "unzoom"
                caption = Translate(language, "Zoom zurücknehmen", "Un-Zoom", "撤销缩放")
            Case 9
                tag = "Autoscale"
                caption = Translate(language, "Automatische Skalierung", "Autoscale", "自动缩放")
            Case 10
                tag = "Manuscale"
                caption = Translate(language, "Manuelle Skalierung...", "Manual Scale...", "手动缩放...")
            Case 11
                tag = "Begin_zero"
                caption = Translate(language, "Bei Null beginnen", "Begin at Zero", "从零开始")
        End Select

        ' Only column 3 returns the caption. Columns 1 and 2, and any other number, all return the
        ' tag. Example: item 5 with "DE" gives "Standardskalierung" for column 3 and "set_default"
        ' for column 1 or 2.
        If column = 3 Then Return caption
        Return tag
    End Function

End Module
