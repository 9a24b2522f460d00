''' <summary>
''' Configures the condition that starts ECU data logging, reports the logging state and the storage
''' capacity, and downloads logged flash pages into numbered CSV files. Trigger edits go straight
''' into engineData and are sent with WriteSetupBlock. setupFlag stays set while SetupWindow runs
''' SetupFrame, so filling the controls from engineData sends nothing back. computeChannels and
''' computeSampleRate feed computeFileLength, whose timePerPage and totalStorageMinutes are then
''' read by UpdateStatus and GetFileButton_Click. A download reads four header pages into
''' dataAcqHeader, and DecodeFileHeader sets the shared save list and record size. Each data page
''' then goes through DecodePage into DecodeData, which must emit columns in the header's order.
''' </summary>
Public Class frmDataAcquisition
    '=========================================================================================================
    Private windowNumber As Integer
    ''' <summary>
    ''' True only while SetupWindow runs SetupFrame. Assigning SelectedIndex to the combo boxes
    ''' during setup raises their SelectedIndexChanged events. Every handler tests this flag first,
    ''' so loading the controls from engineData never calls WriteSetupBlock.
    ''' </summary>
    Private setupFlag As Boolean
    Private frame As myFrameBox
    Private channelLabel As Label
    Private channelCombo As myComboBox
    Private andOrCombo As myComboBox
    Private andOrLabel As New Label
    Private greaterLessCombo As myComboBox
    Private greaterLessLabel As Label
    Private conditionLabel As Label
    Private conditionCombo As myComboBox
    Private valueLabel As Label
    Private valueText As myTextBox
    ''' <summary>
    ''' Set by the Cancel button and by a refused overwrite, and cleared at the start of a download.
    ''' The transfer loops test it before each page. Application.DoEvents runs once per page, so a
    ''' Cancel click is handled while the transfer is still running.
    ''' </summary>
    Private cancelFlag As Boolean
    ''' <summary>
    ''' Handed to DecodeData by DecodePage. DecodePage sets it when a header is decoded and clears
    ''' it after the first record that produces a CSV row. That row's counter value becomes the zero
    ''' point of the file's time column.
    ''' </summary>
    Private initTimeFlag As Boolean
    ''' <summary>
    ''' Path of the numbered CSV currently being written. DecodeFileHeader puts it into the error
    ''' message when a header fails its marker checks, so the user can see which output file is
    ''' affected.
    ''' </summary>
    Private fileNameSave As String

    ''' <summary>
    ''' Incremented on every UpdateStatus call and set back to 0 when it reaches 5, so it cycles 1,
    ''' 2, 3, 4, 0. It picks how many dots, from one to five, follow the flash-busy warning, which
    ''' makes that warning appear animated.
    ''' </summary>
    Private loopCounter As Byte
    ''' <summary>
    ''' Receives the four 256-byte header pages read at the start of each output file, at offsets 0,
    ''' 256, 512 and 768. DecodeFileHeader checks a pair of marker bytes at each of those offsets,
    ''' so the copy must keep the order page 0 through page 3.
    ''' </summary>
    Private dataAcqHeader(1024) As Byte

    Private fileLengthFrame As myFrameBox
    ''' <summary>
    ''' Nine radio buttons, indexes 0 to 8, all in fileLengthFrame, so only one can be checked at a
    ''' time. Index 7 is hidden, and index 8 is the custom length that enables fileLengthText.
    ''' GetFileButton_Click turns the checked index into seconds.
    ''' </summary>
    Private fileLengthButton(8) As RadioButton
    Private fileLengthText As myTextBox
    Private fileLengthLabel As Label
    ''' <summary>
    ''' Download length the user asked for, in seconds. It is a field, so if no button is checked
    ''' the previous request is used again. GetFileButton_Click clamps it to the data actually
    ''' recorded before counting pages.
    ''' </summary>
    Private myFileLengthInSec As Single
    ''' <summary>
    ''' Set by DecodeData when it meets a record whose first eight bytes are all zero.
    ''' GetFileButton_Click acts on it only when myValidDataFlag is also set: it closes the current
    ''' CSV and opens the next numbered one.
    ''' </summary>
    Public timeForNextFileFlag As Boolean
    ''' <summary>
    ''' Set by UpdateStatus when there is nothing to download. UpdateStatus calls updateStartButton
    ''' before setting it, so the flag is used on the following refresh: in the armed state it
    ''' disables Get File once and is cleared. While storage stays empty it is set again on every
    ''' refresh.
    ''' </summary>
    Private getFileButtonFlag As Boolean
    Private getFileButton As Button
    Private myCancelButton As Button
    ''' <summary>
    ''' Seconds covered by one flash page, written by computeFileLength. UpdateStatus multiplies it
    ''' by the current page to show how much data is stored. GetFileButton_Click uses it to clamp
    ''' the request when memory has not wrapped.
    ''' </summary>
    Private timePerPage As Single           'sec
    ''' <summary>
    ''' Recording capacity in minutes, from computeFileLength, and 0 when no channel is selected.
    ''' UpdateStatus treats anything under 1 as no channels, and a download from wrapped memory is
    ''' limited to this many minutes.
    ''' </summary>
    Private totalStorageMinutes As Single
    ''' <summary>
    ''' Cleared at the start of each download. DecodeData sets it when an all-zero record turns up
    ''' on a page other than page 0. Together with timeForNextFileFlag it decides when a new output
    ''' file starts.
    ''' </summary>
    Private myValidDataFlag As Boolean
    ''' <summary>
    ''' Index of the page being decoded. It is set just before each page read so DecodeData can tell
    ''' whether an all-zero record came from page 0.
    ''' </summary>
    Private myCurrentPage As Integer
    Private debugData As Integer

    Private Const DATA_ACQ_EVENT_NOT_AVALIBLE As Integer = 0
    Private Const DATA_ACQ_EVENT_INIT As Integer = 1
    Private Const DATA_ACQ_EVENT_ARMED As Integer = 2
    Private Const DATA_ACQ_EVENT_RUNNING As Integer = 3
    Private Const DATA_ACQ_EVENT_STOP As Integer = 4
    Private Const DATA_ACQ_EVENT_ERROR As Integer = 5
    Private Const DATA_ACQ_EVENT_OFF As Integer = 6
    Private Const DATA_ACQ_EVENT_WAIT_FOR_SUB_SECTOR_ERASE As Integer = 7
    Private Const DATA_ACQ_EVENT_WAIT_FOR_ERASE As Integer = 8

    '=========================================================================================================
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        '=========================================================================================================
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        '=========================================================================================================
        Me.Text = "Data Acquisition Setup and Control"

        ' The constructor only creates controls, adds them to their containers and attaches
        ' handlers. Widths, fonts, list items and positions are set later in SetupFrame, so any
        ' control added here must also be laid out there.
        frame = New myFrameBox()
        Me.Controls.Add(frame)
        frame.Text = "Start Configuration "

        channelCombo = New myComboBox()
        frame.Controls.Add(channelCombo)
        ' Handlers are attached once, here. SetupFrame later assigns SelectedIndex, which raises
        ' these events. Each handler relies on setupFlag and on its own equality check to avoid
        ' sending the setup block while the form is being filled.
        AddHandler channelCombo.SelectedIndexChanged, New EventHandler(AddressOf channelCombo_SelectedIndexChanged)

        channelLabel = New Label
        frame.Controls.Add(channelLabel)
        channelLabel.Text = "Switch"
        channelLabel.AutoSize = True

        andOrCombo = New myComboBox()
        frame.Controls.Add(andOrCombo)
        AddHandler andOrCombo.SelectedIndexChanged, New EventHandler(AddressOf AndOrCombo_SelectedIndexChanged)

        andOrLabel = New Label
        frame.Controls.Add(andOrLabel)
        andOrLabel.Text = "Logical Operator"
        andOrLabel.AutoSize = True

        conditionCombo = New myComboBox()
        frame.Controls.Add(conditionCombo)
        AddHandler conditionCombo.SelectedIndexChanged, New EventHandler(AddressOf conditionCombo_SelectedIndexChanged)

        conditionLabel = New Label
        frame.Controls.Add(conditionLabel)
        conditionLabel.Text = "Parameter"
        conditionLabel.AutoSize = True

        greaterLessCombo = New myComboBox()
        frame.Controls.Add(greaterLessCombo)
        AddHandler greaterLessCombo.SelectedIndexChanged, New EventHandler(AddressOf greaterLessCombo_SelectedIndexChanged)

        greaterLessLabel = New Label
        frame.Controls.Add(greaterLessLabel)
        greaterLessLabel.Text = "Relationship"
        greaterLessLabel.AutoSize = True

        valueText = New myTextBox()
        frame.Controls.Add(valueText)
        ' The threshold is committed on LostFocus rather than on each keystroke.
        ' valueTextLostFocus reads valueText.myValue only once the user leaves the box, so partly
        ' typed numbers are never converted or sent.
        AddHandler valueText.LostFocus, New EventHandler(AddressOf valueTextLostFocus)

        valueLabel = New Label
        frame.Controls.Add(valueLabel)
        valueLabel.Text = "Value"
        valueLabel.AutoSize = True

        ' Used as the saveWindow index for this form's stored position, size, state and open flag.
        ' It must match the 21 that frmActivated writes to windowWithFocus, so the two values must
        ' be changed together.
        windowNumber = 21

        ' Manual start begins disabled: StartButton_Click returns at once until updateStartButton
        ' sees the armed state and sets manualStartEnableFlag. manualStartFlag marks a run started
        ' from this button, so that only such a run can later be stopped from it.
        manualStartEnableFlag = False
        manualStartFlag = False
        loopCounter = 0


        fileLengthFrame = New myFrameBox()
        Me.Controls.Add(fileLengthFrame)
        fileLengthFrame.Text = "Length of File to Download"

        Dim x As Integer
        ' UBound of the nine-element array is 8, so this creates buttons 0 through 8. All of them
        ' share FileLengthButtonCheckedChanged and the same 8-point font.
        For x = 0 To UBound(fileLengthButton)
            fileLengthButton(x) = New RadioButton()
            fileLengthFrame.Controls.Add(fileLengthButton(x))
            With fileLengthButton(x)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
                AddHandler fileLengthButton(x).CheckedChanged, New EventHandler(AddressOf FileLengthButtonCheckedChanged)

            End With
        Next
        ' These labels are matched to the seconds in GetFileButton_Click. Buttons 0 to 6 (1, 5,
        ' 10, 20, 30, 45 and 60 minutes) become 60 through 3600 seconds there, so the order of the
        ' texts must follow those checks.
        fileLengthButton(0).Text = "   1 min"
        fileLengthButton(1).Text = "   5 min"
        fileLengthButton(2).Text = "  10 min"
        fileLengthButton(3).Text = "  20 min"
        fileLengthButton(4).Text = "  30 min"
        fileLengthButton(5).Text = "  45 min"
        fileLengthButton(6).Text = "  60 min"
        fileLengthButton(7).Text = "All Data"
        fileLengthButton(8).Text = "Custom Min"
        ' The All Data choice is hidden, so the user can pick only the seven fixed lengths or the
        ' custom one. Its Bottom is still used to place button 8 below it.
        fileLengthButton(7).Visible = False

        fileLengthText = New myTextBox()
        fileLengthFrame.Controls.Add(fileLengthText)
        With fileLengthText
            ' Custom length in minutes, limited to 0 through 30000 and defaulting to 2. It is read
            ' only when button 8 is checked, as myValue times 60 seconds.
            .myMinValue = 0.0F
            .myMaxValue = 30000.0F
            .myValue = 2.0F
            .Width = 50
            .myFormat = "F1"
            .Text = "2"
            .TextAlign = HorizontalAlignment.Center
            ' Replaces the plain "2" set just above with the value formatted by myFormat, so the
            ' box shows "2.0".
            .Text = Format(.myValue, .myFormat)
            AddHandler fileLengthText.LostFocus, New EventHandler(AddressOf FileLengthTextLostFocus)
        End With

        fileLengthLabel = New Label
        Me.Controls.Add(fileLengthLabel)
        With fileLengthLabel
            .AutoSize = True
            .Font = New Font("Arial", fontSize9, FontStyle.Regular)
        End With


        getFileButton = New Button
        fileLengthFrame.Controls.Add(getFileButton)
        With getFileButton
            .size = New Point(100, 40)
            .Text = "Get File"
            AddHandler getFileButton.Click, New EventHandler(AddressOf GetFileButton_Click)
        End With

        myCancelButton = New Button
        fileLengthFrame.Controls.Add(myCancelButton)
        With myCancelButton
            .size = New Point(100, 40)
            .Text = "Cancel"
            AddHandler myCancelButton.Click, New EventHandler(AddressOf MyCancelButton_Click)
        End With

        ' BulkButton starts hidden. SetupFrame still sizes and positions it, and updateStartButton
        ' keeps setting its Enabled state.
        BulkButton.Visible = False

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        windowWithFocus = 21

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        windowWithFocus = 0

    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a user close clears the open flag. Any other close reason leaves the saved record
        ' marked open.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' The window state is saved on every close, whatever the reason, so SetupWindow can apply
        ' it next time.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden. This
        ' instance, its controls and its fields stay alive for the next SetupWindow call.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub SetupWindow()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        saveWindow(windowNumber).open = True

        ' Position is restored only in the Normal state. The client size is always forced to 390
        ' by 460, so the saved width and height are not applied here.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(390, 460)
        End If

        ' The saved state is applied after the position, so the position just set is the one used
        ' if the form later returns to Normal.
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        ' setupFlag brackets SetupFrame so that the SelectedIndexChanged events it raises do not
        ' write the setup block. It must be cleared afterwards, or every later user edit would be
        ' ignored by the handlers.
        setupFlag = True
        SetupFrame()
        setupFlag = False

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub SaveFormPosition()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Me.WindowState = FormWindowState.Normal Then
            ' Only a Normal window's bounds are saved, so minimized or maximized coordinates never
            ' overwrite the stored position.
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        SaveFormPosition()
        ' Repaints the form right after its bounds are saved.
        Me.Refresh()


    End Sub
    Private Sub SetupFrame()
        '=========================================================================================================
        Dim y As Integer
        Dim i As Integer
        Dim x As Integer
        Dim myX As Single
        Dim myY As Single
        '=========================================================================================================
        channelLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' Item 0 is None and items 1 to 7 are the digital inputs. The combo index is stored as is
        ' in engineData.dataAcqStartChannel and read back the same way.
        With channelCombo
            .Width = 100
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Items.Clear()
            .Items.Add("None")
            For i = 1 To 7
                .Items.Add("Digital Input #" + CStr(i))
            Next
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Raises channelCombo_SelectedIndexChanged, which exits at once because SetupWindow
            ' has set setupFlag.
            .SelectedIndex = engineData.dataAcqStartChannel
        End With

        andOrLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        With andOrCombo

            .Width = 100
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Items.Clear()
            .Items.Add("Or")
            .Items.Add("And")
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Index 0 is Or and index 1 is And. The index itself is the stored value of
            ' dataAcqStartAndOr.
            .SelectedIndex = engineData.dataAcqStartAndOr
        End With

        conditionLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        With conditionCombo
            .Width = 130
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
        End With
        ' updateValues fills conditionCombo and selects the stored parameter. It also checks the
        ' first file length button, so every setup resets the download length to 1 minute.
        updateValues()

        greaterLessLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        With greaterLessCombo
            .Width = 100
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Items.Clear()
            .Items.Add("Greater Than")
            .Items.Add("Less Than")
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Index 0 is Greater Than and index 1 is Less Than, stored as dataAcqStartGreaterLess.
            .SelectedIndex = engineData.dataAcqStartGreaterLess
        End With

        valueLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        With valueText
            .Width = 100
            .TextAlign = HorizontalAlignment.Center

        End With
        ' Runs after conditionCombo is filled, so the threshold is shown in the units and with the
        ' limits of the stored parameter.
        updateDataAcqStartValue()


        '====================================================================================================================
        '//  Frame Box
        y = 35
        frame.Size = New Point(370, 120)
        ' Centres the combo column. With a 370-wide frame and a 100-wide combo, (370 - 100) / 2 is
        ' 135, plus 10 gives x = 145. Labels then sit at 35, the parameter combo at 5, the
        ' relationship combo at 145 and the value box at 255, on rows 20, 55 and 90 since y is 35.
        x = (frame.Width - channelCombo.Width) / 2
        x += 10
        channelLabel.Location = New Point(x - 110, 20 + frmGlobal.LabelToTextBoxOffset)
        channelCombo.Location = New Point(x, 20)
        andOrLabel.Location = New Point(x - 110, 20 + y + frmGlobal.LabelToTextBoxOffset)
        andOrCombo.Location = New Point(x, 20 + y)
        conditionCombo.Location = New Point(x - 140, 20 + (y * 2))
        greaterLessCombo.Location = New Point(x, 20 + (y * 2))
        valueText.Location = New Point(x + 110, 20 + (y * 2))

        ' The third row has no visible captions; the parameter, relationship and value controls
        ' are recognised only by their contents.
        valueLabel.Visible = False
        conditionLabel.Visible = False
        greaterLessLabel.Visible = False


        ' Refreshes timePerPage and totalStorageMinutes before UpdateStatus, further down, builds
        ' the storage text from them.
        computeFileLength()

        fileLengthLabel.Location = New Point(10, 10)
        ChannelButton.Size = New Point(100, 40)
        ChannelButton.Location = New Point(20, fileLengthLabel.Bottom + 50)
        fileLengthFrame.Location = New Point(150, fileLengthLabel.Bottom + 15)
        fileLengthFrame.Size = New Point(230, 230)
        ' Buttons 0 to 3 stack in a column at x 10 and buttons 4 to 7 in a column at x 130, each 5
        ' pixels below the one before. Button 8 goes under button 7, which is hidden, using that
        ' button's Bottom for its row.
        fileLengthButton(0).Location = New Point(10, 20)
        For i = 1 To 3
            fileLengthButton(i).Location = New Point(10, fileLengthButton(i - 1).Bottom + 5)
        Next
        fileLengthButton(4).Location = New Point(130, 20)
        For i = 5 To 7
            fileLengthButton(i).Location = New Point(fileLengthButton(i - 1).Left, fileLengthButton(i - 1).Bottom + 5)
        Next
        fileLengthButton(8).Location = New Point(10, fileLengthButton(7).Bottom + 5)

        ' The custom minutes box sits 10 pixels to the right of button 8, on the same row.
        myX = fileLengthButton(8).Right + 10
        myY = fileLengthButton(8).Top
        fileLengthText.Location = New Point(myX, myY)
        fileLengthText.Width = 50
        ' Centred in the 230-wide frame: (230 - 100) / 2 is 65, placed 20 pixels below the custom
        ' box.
        getFileButton.Location = New Point((fileLengthFrame.Width - getFileButton.Width) / 2, fileLengthText.Bottom + 20)
        ' Cancel takes the same place as Get File. SetupEnable and updateStartButton keep only one
        ' of the two visible at a time.
        myCancelButton.Location = New Point(getFileButton.Left, getFileButton.Top)
        eraseButton.Location = New Point(myCancelButton.Left, myCancelButton.Top)

        myCancelButton.size = New Point(100, 40)

        Label1.Font = New Font("Courier New", fontSize10, FontStyle.Regular)
        Label1.Location = New Point(10, fileLengthFrame.Bottom + 10)
        ' A two-line placeholder gives Label1 its final height now. The trigger frame, placed
        ' below at Label1.Bottom, then does not overlap the two-line status text that UpdateStatus
        ' writes.
        Label1.Text = " " + vbCrLf + " "

        Label3.Font = New Font("Courier New", fontSize10, FontStyle.Regular)
        Label3.Location = New Point(10, 10)
        ' Label3 shows transfer progress. It is made visible only while GetFileButton_Click is
        ' reading pages, and hidden again when the transfer ends.
        Label3.Text = "  Reading Page #####"
        Label3.Visible = False

        ' Label4 carries the red flash-busy warning that UpdateStatus writes, and is blank
        ' otherwise.
        Label4.Font = New Font("Courier New", fontSize8, FontStyle.Bold)
        Label4.Location = New Point(10, 10)
        myX = 65

        ' Placed only after Label1 has its font, position and placeholder text, because its top
        ' depends on Label1.Bottom.
        frame.Location = New Point(10, Label1.Bottom + 10)

        myCancelButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        myCancelButton.Text = "Cancel File" + vbCrLf + "Transfer"

        GetDirectoryButton.Location = New Point(20, 60)
        GetDirectoryButton.size = New Point(100, 40)
        GetDirectoryButton.Height = 40
        GetDirectoryButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        GetDirectoryButton.Visible = False

        getFileButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' The left-hand buttons stack downward from ChannelButton with 20-pixel gaps: Start below
        ' it, then Erase below Start.
        StartButton.Location = New Point(20, ChannelButton.Bottom + 20)
        StartButton.size = New Point(100, 40)
        StartButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        eraseButton.Location = New Point(20, StartButton.Bottom + 20)
        eraseButton.size = New Point(100, 40)
        eraseButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' BulkButton shares eraseButton's position; it has been hidden since construction.
        BulkButton.Location = New Point(20, StartButton.Bottom + 20)
        BulkButton.size = New Point(100, 40)
        BulkButton.Text = "Format" + vbCrLf + "(68 seconds)"
        BulkButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' UpdateStatus queries the current state and then sets button enablement, the status text
        ' and the storage text.
        UpdateStatus()

        ' Runs last so that, without a valid password, the erase, start and channel buttons and
        ' the trigger frame end up disabled, whatever UpdateStatus just set.
        setupPasswordFeatures()

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub updateDataAcqStartValue()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With valueText
            Dim tempSingle As Single

            ' Shows the stored threshold, kept in ECU units, in the units of the chosen parameter
            ' and sets the entry limits. Ranges such as AIR To WATER rely on those condition codes
            ' being consecutive. valueTextLostFocus converts back with the matching inverse for
            ' each case.
            Select Case engineData.dataAcqStartCondition

                Case DATA_ACQ_START_CONDITION_NOTHING
                    .Text = ""

                Case DATA_ACQ_START_CONDITION_RPM
                    ' RPM and the frequency inputs are stored unconverted, so the text is the raw
                    ' number with no decimals.
                    .Text = engineData.dataAcqStartValue.ToString("F0")
                    .myMaxValue = 30000.0F
                    .myMinValue = 0.0F

                Case DATA_ACQ_START_CONDITION_TPS
                    tempSingle = frmGlobal.EcuUnitsToPercent(engineData.dataAcqStartValue)
                    .Text = tempSingle.ToString("F1")
                    .myMaxValue = 100.0F
                    .myMinValue = 0.0F

                Case DATA_ACQ_START_CONDITION_MAP
                    tempSingle = frmGlobal.EcuUnitsToPressure(engineData.dataAcqStartValue)
                    .Text = tempSingle.ToString("F1")
                    .myMaxValue = 300.0F
                    .myMinValue = 0.0F

                Case DATA_ACQ_START_CONDITION_AIR To DATA_ACQ_START_CONDITION_WATER
                    tempSingle = EcuUnitsToTemperature(engineData.dataAcqStartValue)
                    .Text = tempSingle.ToString("F0")
                    .myMinValue = -40.0F
                    .myMaxValue = 300.0F


                Case DATA_ACQ_START_CONDITION_ANALOG_1 To DATA_ACQ_START_CONDITION_ANALOG_7
                    tempSingle = frmGlobal.EcuUnitsToVolts(engineData.dataAcqStartValue)
                    .Text = tempSingle.ToString("F2")
                    .myMinValue = 0.0F
                    .myMaxValue = 5.0F

                ' Analog 8 has a 0 to 22 V range, against 0 to 5 V for inputs 1 to 7. The same 22
                ' full scale is passed to VoltsToEcuUnits when the value is written back.
                Case DATA_ACQ_START_CONDITION_ANALOG_8
                    tempSingle = frmGlobal.EcuUnitsToVolts(engineData.dataAcqStartValue)
                    .Text = tempSingle.ToString("F2")
                    .myMinValue = 0.0F
                    .myMaxValue = 22.0F

                Case DATA_ACQ_START_CONDITION_FREQ_1 To DATA_ACQ_START_CONDITION_FREQ_4
                    .Text = engineData.dataAcqStartValue.ToString("F0")
                    .myMaxValue = 6000.0F
                    .myMinValue = 0.0F

                Case Else
                    ' An unknown condition shows -99 and leaves whatever limits were set before.
                    .Text = "-99"

            End Select

        End With
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function computeFileLength() As String
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim updateRate As Single
        Dim fileLengthSec As Single
        Dim channelCount As UInt16
        Dim updatesPerPage As UInt16

        ' Returns the capacity text and, as a side effect, sets timePerPage and
        ' totalStorageMinutes, which UpdateStatus and GetFileButton_Click read. The callers in
        ' this class use only the side effects.
        updateRate = computeSampleRate()
        channelCount = computeChannels()

        ' channelCount is bytes per record: 2 for time plus 2 per selected channel. Any value
        ' under 4 therefore means only the time field would be recorded.
        If channelCount < 4 Then
            fileLengthSec = 0
            computeFileLength = "No Channels Selected"
        Else
            ' Worked example: 10 bytes per record fit 256 \ 10 = 25 records per page, and at 100
            ' Hz a page covers 0.25 s. Multiplying by 32768 pages and dividing by 60 gives about
            ' 136.5, which is minutes despite the variable name, shown as 137 min.
            updatesPerPage = 256 \ channelCount
            timePerPage = updatesPerPage / updateRate 'secs
            fileLengthSec = timePerPage * (32768.0F) / 60.0F
            ' Device type 4 has sixteen times as many pages, so the same example gives about
            ' 2184.5 minutes. GetFileButton_Click uses 524288 pages for this device to match.
            If dataAcquisitionSfmDevice = 4 Then
                fileLengthSec *= 16   'Mbit
            End If
            computeFileLength = "Storage Available " & fileLengthSec.ToString("F0") + " min"
        End If
        ' Written in both branches, so with no channels it holds 0, which UpdateStatus reports as
        ' NO Channels Selected.
        totalStorageMinutes = fileLengthSec

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub defaultDataAcqStartValue()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With valueText
            ' Picks a starting threshold in ECU units whenever the parameter changes, so the old
            ' number is not reused in another parameter's units. Every case writes
            ' engineData.dataAcqStartValue; valueText is only the With target and is not changed
            ' here.
            Select Case engineData.dataAcqStartCondition

                Case DATA_ACQ_START_CONDITION_NOTHING
                    engineData.dataAcqStartValue = 0

                Case DATA_ACQ_START_CONDITION_RPM
                    engineData.dataAcqStartValue = 1000

                Case DATA_ACQ_START_CONDITION_TPS
                    engineData.dataAcqStartValue = PercentToEcuUnits(100.0F)

                Case DATA_ACQ_START_CONDITION_MAP
                    ' Pressure type 0 is the psi setting, per the label in updateValues, so the
                    ' default is 14 in psi mode and 100 in kPa mode.
                    If engineData.systemPressureType = 0 Then
                        engineData.dataAcqStartValue = PressureToEcuUnits(14.0F)
                    Else
                        engineData.dataAcqStartValue = PressureToEcuUnits(100.0F)
                    End If

                Case DATA_ACQ_START_CONDITION_AIR To DATA_ACQ_START_CONDITION_WATER
                    engineData.dataAcqStartValue = TemperatureToEcuUnits(68.0F)

                Case DATA_ACQ_START_CONDITION_ANALOG_1 To DATA_ACQ_START_CONDITION_ANALOG_7
                    ' The second argument is the full-scale voltage: 5 for inputs 1 to 7 and 22
                    ' for input 8, the same pairs valueTextLostFocus uses.
                    engineData.dataAcqStartValue = VoltsToEcuUnits(3.0F, 5.0F)

                Case DATA_ACQ_START_CONDITION_ANALOG_8
                    engineData.dataAcqStartValue = VoltsToEcuUnits(8.0F, 22.0F)

                Case DATA_ACQ_START_CONDITION_FREQ_1 To DATA_ACQ_START_CONDITION_FREQ_4
                    engineData.dataAcqStartValue = 100

                Case Else
                    engineData.dataAcqStartValue = 0

            End Select

        End With

    End Sub
    Private Sub valueTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        '=========================================================================================================

        Dim tempShort As Short
        '=========================================================================================================
        If setupFlag Then Exit Sub

        ' Converts the entered value from display units back to ECU units with the inverse of the
        ' conversion in updateDataAcqStartValue. The result is narrowed to Short. The RPM limit of
        ' 30000 and the frequency limit of 6000 set there both lie within Short's range.
        Select Case engineData.dataAcqStartCondition

            Case DATA_ACQ_START_CONDITION_NOTHING
                tempShort = 0

            Case DATA_ACQ_START_CONDITION_RPM
                tempShort = valueText.myValue

            Case DATA_ACQ_START_CONDITION_TPS
                tempShort = PercentToEcuUnits(valueText.myValue)

            Case DATA_ACQ_START_CONDITION_MAP
                tempShort = PressureToEcuUnits(valueText.myValue)

            Case DATA_ACQ_START_CONDITION_AIR To DATA_ACQ_START_CONDITION_WATER
                tempShort = TemperatureToEcuUnits(valueText.myValue)

            Case DATA_ACQ_START_CONDITION_ANALOG_1 To DATA_ACQ_START_CONDITION_ANALOG_7
                tempShort = VoltsToEcuUnits(valueText.myValue, 5.0F)

            Case DATA_ACQ_START_CONDITION_ANALOG_8
                tempShort = VoltsToEcuUnits(valueText.myValue, 22.0F)

            Case DATA_ACQ_START_CONDITION_FREQ_1 To DATA_ACQ_START_CONDITION_FREQ_4
                tempShort = valueText.myValue

            Case Else
                tempShort = 0

        End Select

        ' Only a changed value is stored and sent. Redisplaying from the stored value shows the
        ' number as it survives the round trip through ECU units, so the box may differ slightly
        ' from what was typed.
        If Not tempShort = engineData.dataAcqStartValue Then
            engineData.dataAcqStartValue = tempShort
            updateDataAcqStartValue()
            WriteSetupBlock()
        End If


    End Sub

    Private Sub greaterLessCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub
        ' Same pattern as the other trigger combos: skip during setup, skip when the index already
        ' matches engineData, otherwise store the index and send the whole setup block.
        If engineData.dataAcqStartGreaterLess = greaterLessCombo.SelectedIndex Then Exit Sub
        engineData.dataAcqStartGreaterLess = greaterLessCombo.SelectedIndex
        WriteSetupBlock()
    End Sub
    Private Sub conditionCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub
        If engineData.dataAcqStartCondition = conditionCombo.SelectedIndex Then Exit Sub

        ' Order matters here. The new parameter is stored, a default threshold in its units
        ' replaces the old one, and both go out in one WriteSetupBlock. Only then is the text
        ' refreshed with the new units and limits.
        engineData.dataAcqStartCondition = conditionCombo.SelectedIndex
        defaultDataAcqStartValue()
        WriteSetupBlock()
        updateDataAcqStartValue()
    End Sub

    Private Sub channelCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub
        ' Index 0, None, is stored like any other channel.
        If Not engineData.dataAcqStartChannel = channelCombo.SelectedIndex Then
            engineData.dataAcqStartChannel = channelCombo.SelectedIndex
            WriteSetupBlock()
        End If

    End Sub
    Private Sub AndOrCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub
        If engineData.dataAcqStartAndOr = andOrCombo.SelectedIndex Then Exit Sub

        engineData.dataAcqStartAndOr = andOrCombo.SelectedIndex
        WriteSetupBlock()
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartButton.Click
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        If Not manualStartEnableFlag Then Exit Sub

        ' In the armed state (2), a click marks this run as manual and starts acquisition. It also
        ' disables the button until updateStartButton enables it again in the running state.
        If dataAcquisitionEvent = 2 Then
            manualStartFlag = True
            StartButton.Enabled = False
            DataAcqStartStop()
        End If

        ' In the running state (3), a click stops acquisition only if this button started the run.
        ' A run started by the trigger condition is not stopped from here.
        If dataAcquisitionEvent = 3 Then
            If manualStartFlag Then
                DataAcqStartStop()
                manualStartFlag = False
            End If
        End If

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub updateStartButton()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim startFlag As Boolean
        ' startFlag turns False only during a manually started run, which disables the trigger
        ' frame below until that run ends.
        startFlag = True

        ' Sets button enablement from the acquisition state code, compared here as literal
        ' numbers; codes 16 and 17 appear only in this method.
        Select Case dataAcquisitionEvent

            Case 2 'arm
                StartButton.Text = "Manual Start"

                ' Start is enabled only with a valid password. Otherwise it keeps its earlier
                ' state, which setupPasswordFeatures has set to disabled.
                If passwordValidFlag Then
                    StartButton.Enabled = True
                End If

                BulkButton.Enabled = True
                GetDirectoryButton.Enabled = True

                ' Uses up the flag set by the previous UpdateStatus: when it was set, Get File is
                ' disabled for this refresh and the flag is cleared.
                If getFileButtonFlag Then
                    getFileButton.Enabled = False
                    getFileButtonFlag = False
                Else
                    getFileButton.Enabled = True
                End If

                ' Opens the gate tested at the top of StartButton_Click; it is set only here, in
                ' the armed state.
                manualStartEnableFlag = True

            Case 3 'manual running
                StartButton.Text = "Manual Stop"
                ' Only a manual run leaves the Stop button clickable; a run started by the trigger
                ' keeps it disabled.
                If manualStartFlag = True Then
                    StartButton.Enabled = True
                    startFlag = False
                Else
                    StartButton.Enabled = False
                End If
                BulkButton.Enabled = False
                GetDirectoryButton.Enabled = False
                getFileButton.Enabled = False

            Case 8 'off
                BulkButton.Enabled = False
                GetDirectoryButton.Enabled = False
                getFileButton.Enabled = False
                StartButton.Enabled = False

            Case 16 'wait for format
                BulkButton.Enabled = True
                GetDirectoryButton.Enabled = True
                getFileButton.Enabled = True
                StartButton.Enabled = False

            Case 17 'waiting for erase'
                BulkButton.Enabled = True
                GetDirectoryButton.Enabled = True
                getFileButton.Enabled = True
                Debug.Print("5")
                StartButton.Enabled = False

            Case Else
                BulkButton.Enabled = True
                GetDirectoryButton.Enabled = True
                getFileButton.Enabled = True
                StartButton.Enabled = True

        End Select
        ' Every refresh hides Cancel and shows Get File. During a transfer, frmMain.Timer1 is
        ' disabled and SetupEnable(False) has swapped these two buttons.
        myCancelButton.Visible = False
        getFileButton.Visible = True

        ' The trigger frame is editable only with a valid password and outside a manual run.
        If passwordValidFlag Then
            frame.Enabled = startFlag
        Else
            frame.Enabled = False

        End If

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub updateValues()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim x As Integer

        ' Builds the 18 parameter names in the shared dataAcqStartConditionArray. Each name's
        ' index is the condition code stored in engineData, so the order must follow the
        ' DATA_ACQ_START_CONDITION codes. Unit labels follow the system pressure and temperature
        ' settings.
        dataAcqStartConditionArray(0) = "Nothing"
        dataAcqStartConditionArray(1) = "RPM"
        dataAcqStartConditionArray(2) = "TPS (%)"
        If engineData.systemPressureType = 0 Then
            dataAcqStartConditionArray(3) = "MAP (psi)"
        Else
            dataAcqStartConditionArray(3) = "MAP (kPa)"
        End If

        If engineData.systemTempType = 0 Then
            dataAcqStartConditionArray(4) = "Air Temp (" & myDegChar & "F)"
            dataAcqStartConditionArray(5) = "Coolant Temp (" & myDegChar & "F)"

        Else
            dataAcqStartConditionArray(4) = "Air Temp (" & myDegChar & "C)"
            dataAcqStartConditionArray(5) = "Coolant Temp (" & myDegChar & "C)"

        End If

        dataAcqStartConditionArray(6) = "Analog #1 (V)"
        dataAcqStartConditionArray(7) = "Analog #2 (V)"
        dataAcqStartConditionArray(8) = "Analog #3 (V)"
        dataAcqStartConditionArray(9) = "Analog #4 (V)"
        dataAcqStartConditionArray(10) = "Analog #5 (V)"
        dataAcqStartConditionArray(11) = "Analog #6 (V)"
        dataAcqStartConditionArray(12) = "Analog #7 (V)"
        dataAcqStartConditionArray(13) = "Analog #8 (V)"

        dataAcqStartConditionArray(14) = "Frequency #1 (Hz)"
        dataAcqStartConditionArray(15) = "Frequency #2 (Hz)"
        dataAcqStartConditionArray(16) = "Frequency #3 (Hz)"
        dataAcqStartConditionArray(17) = "Frequency #4 (Hz)"

        ' Rebuilt from scratch on each call, so the units in the labels follow the current
        ' settings.
        With conditionCombo
            .Items.Clear()
            For x = 0 To UBound(dataAcqStartConditionArray)
                .Items.Add(dataAcqStartConditionArray(x))
            Next
            ' Setting SelectedIndex raises conditionCombo_SelectedIndexChanged. The index equals
            ' the stored condition, so the handler exits at its equality check even when setupFlag
            ' is clear.
            .SelectedIndex = engineData.dataAcqStartCondition
        End With
        ' Resets the download length to 1 minute every time the list is rebuilt.
        fileLengthButton(0).Checked = True
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub UpdateStatus()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim status As String
        Dim redFlag As Boolean
        Dim validFlag As Boolean
        Dim pageEndMinutes As Single
        Dim fileLengthSec As String
        Dim eraseFlag As Boolean

        redFlag = False
        eraseFlag = True
        validFlag = False

        loopCounter += 1
        If loopCounter = 5 Then
            loopCounter = 0
        End If

        ' DataAcqStatus runs first, before dataAcquisitionEvent is read here and in
        ' updateStartButton.
        DataAcqStatus()

        ' Buttons are refreshed before getFileButtonFlag is set further down, so a flag set in
        ' this call takes effect on the next call.
        updateStartButton()

        status = ""
        ' Maps the state code to text. validFlag allows the channel button only in the armed state
        ' and when offline, and redFlag is set only for code 8.
        Select Case dataAcquisitionEvent

            Case 2 'arm
                status = "Armed"
                validFlag = True

            Case 3 'manual running
                ' The page number comes from realTimeData, so the text follows the ECU's write
                ' position on each refresh.
                status = "Running - Current Page " + CStr(realTimeData.dataAcqPage)

            Case 4 'stop
                status = "Stop"

            Case 5 'error
                status = "Error"
                eraseFlag = False

            Case 6 'off
                status = "Off"

            Case 8 'wait for format
                status = "Wait for Format"
                eraseFlag = False
                redFlag = True

            ' Any unlisted code, including 0, 1 and 7, reads Offline when ecuOnline is False and
            ' Hardware Error otherwise.
            Case Else
                If ecuOnline = False Then
                    status = "Offline"
                    validFlag = True
                Else
                    status = "Hardware Error"
                End If
        End Select

        ' Bit 0 of dataAcquisitionSfmStatus drives the warning, which is shown only for code 8.
        ' fileLengthSec briefly holds the dots here; for example, loopCounter 2 gives three dots.
        If (dataAcquisitionSfmStatus And &H1) = 1 Then
            Select Case loopCounter
                Case 0
                    fileLengthSec = "."

                Case 1
                    fileLengthSec = ".."

                Case 2
                    fileLengthSec = "..."

                Case 3
                    fileLengthSec = "...."

                Case 4
                    fileLengthSec = "....."

                Case Else
                    fileLengthSec = ""

            End Select

            If redFlag Then
                Label4.Text = "Flash Memory Busy (do NOT power off the ECU)" + fileLengthSec
                Label4.ForeColor = Color.Red

            Else
                Label4.Text = ""
                Label4.ForeColor = Color.Black

            End If
        Else
            Label4.Text = ""
        End If

        Label1.Text = "Data Acquisition Status: " & vbCrLf & status

        If passwordValidFlag = True Then
            ' Editing channels needs both a valid password and the armed or offline state.
            ChannelButton.Enabled = validFlag
        Else
            ChannelButton.Enabled = False
        End If

        ' A value below 1 minute can only be the 0 that computeFileLength writes when no channel
        ' is selected.
        If totalStorageMinutes < 1 Then
            fileLengthSec = "NO Channels Selected!"
            getFileButtonFlag = True
        Else
            fileLengthSec = "Storage Available " & totalStorageMinutes.ToString("F0") + " min"
            If realTimeData.dataAcqWrapFlag = 0 Then
                ' Stored time in minutes. With 0.25 s per page and the ECU on page 480, 0.25 * 480
                ' / 60 gives 2.0, shown as (data stored 2.0 min).
                pageEndMinutes = timePerPage * realTimeData.dataAcqPage / 60
                fileLengthSec = fileLengthSec + " (data stored " & pageEndMinutes.ToString("F1") + " min)"
                ' Less than 0.01 minute counts as empty and disables Get File on the next refresh.
                ' At 0.25 s per page, pages 0, 1 and 2 give 0, 0.004 and 0.008 minutes, and page 3
                ' gives 0.0125.
                If pageEndMinutes < 0.01 Then
                    getFileButtonFlag = True
                End If
            Else
                ' Once memory has wrapped, the whole capacity holds data, so no stored time is
                ' computed.
                fileLengthSec = fileLengthSec + " (data overwriting)"
            End If
        End If

        fileLengthLabel.Text = fileLengthSec

    End Sub
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function fixNumber(ByVal data As Integer) As String
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim s As String
        s = ""

        ' Pads to three digits for the file-name suffix: 7 gives 007, 42 gives 042, 123 stays 123,
        ' and 1000 or more is left as is.
        If data < 10 Then
            s = "00" + data.ToString("F0")
        ElseIf data < 100 Then
            s = "0" + data.ToString("F0")
        Else
            s = data.ToString("F0")
        End If

        Return s

    End Function
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function computeSampleRate() As Single
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim sampleRate As Single

        ' Maps the update setting to records per second. A setting of 2 gives 33 rather than 33.3,
        ' and any value outside 0 to 6 falls back to 100. computeFileLength and
        ' GetFileButton_Click both divide by this result, and none of the cases gives 0.
        Select Case engineData.dataAcqUpdateCountMax
            Case 0
                sampleRate = 100

            Case 1
                sampleRate = 50

            Case 2
                sampleRate = 33

            Case 3
                sampleRate = 25

            Case 4
                sampleRate = 20

            Case 5
                sampleRate = 10

            Case 6
                sampleRate = 1

            Case Else
                sampleRate = 100

        End Select

        Return sampleRate

    End Function

    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub eraseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles eraseButton.Click
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        computeFileLength()
        ' computeFileLength runs first, so timePerPage and totalStorageMinutes reflect the current
        ' channel list before the erase.
        DataAcqErase()

    End Sub

    Private Sub GetFileButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim saveCsvDlg As SaveFileDialog
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim headerFlag As Boolean
        Dim fileName As String
        Dim fileName2 As String
        Dim newFileName As String
        Dim extraText As String
        Dim myCount As UInt16
        Dim x As Integer
        Dim result As Boolean
        Dim decodeErrorFlag As Boolean
        Dim checkSum As Integer
        Dim moveOnFlag As Boolean
        Dim pageLength As Integer
        Dim pageOffset As Integer
        Dim pageStart As Integer
        Dim sampleRate As Single
        Dim myTimePerPage As Single
        Dim extensionPosition As Integer
        Dim calcPageOffset As Integer
        Dim endPage As Integer           'offset by 1

        Dim myFileLength As Integer
        Dim errorFlag As Boolean
        Dim errorCount As UInt16
        Dim answer As myMsgBoxAnswer
        Dim saveFileFlag As Boolean
        Dim lastPageFlag As Boolean
        Dim endOfFileFlag As Boolean
        Dim myDataAcqLength As Single
        Dim channelCount As UInt16

        ' Total number of flash pages: 524288 for device type 4 and 32768 otherwise, the same 16
        ' to 1 ratio as in computeFileLength. Page indexes wrap at this value.
        If dataAcquisitionSfmDevice = 4 Then
            pageLength = 524288
        Else
            pageLength = 32768
        End If

        saveCsvDlg = New SaveFileDialog
        fileName = ""
        fileName2 = ""
        errorFlag = False
        myCount = 1
        myValidDataFlag = False

        ' Bytes per record, used below for the page time. computeChannels never returns less than
        ' 2, so the division below is never by zero.
        channelCount = computeChannels()
        ' Each button is tested in turn; only one in the frame can be checked, so one assignment
        ' applies. Values are in seconds: 60, 300, 600, 1200, 1800, 2700, 3600, then 100000 for
        ' the hidden All Data, or the custom minutes times 60.
        If fileLengthButton(0).Checked Then
            myFileLengthInSec = 60.0F
        End If
        If fileLengthButton(1).Checked Then
            myFileLengthInSec = 300.0F
        End If
        If fileLengthButton(2).Checked Then
            myFileLengthInSec = 600.0F
        End If
        If fileLengthButton(3).Checked Then
            myFileLengthInSec = 1200.0F
        End If
        If fileLengthButton(4).Checked Then
            myFileLengthInSec = 1800.0F
        End If
        If fileLengthButton(5).Checked Then
            myFileLengthInSec = 2700.0F
        End If
        If fileLengthButton(6).Checked Then
            myFileLengthInSec = 3600.0F
        End If
        If fileLengthButton(7).Checked Then
            myFileLengthInSec = 100000.0F
        End If
        If fileLengthButton(8).Checked Then
            myFileLengthInSec = fileLengthText.myValue * 60
        End If

        ' Before wrapping, the data on hand spans timePerPage times the current page. With 0.25 s
        ' per page at page 480 that is 120 s, so a 300 s request shrinks to 120 s. After wrapping,
        ' the limit is the full capacity, totalStorageMinutes * 60.
        If realTimeData.dataAcqWrapFlag = 0 Then
            myDataAcqLength = timePerPage * realTimeData.dataAcqPage
            If myFileLengthInSec > myDataAcqLength Then
                myFileLengthInSec = myDataAcqLength
            End If
        Else
            If myFileLengthInSec > totalStorageMinutes * 60 Then
                myFileLengthInSec = totalStorageMinutes * 60
            End If
        End If

        sampleRate = computeSampleRate()
        ' Recomputes seconds per page the way computeFileLength does: Floor(256 / 10) = 25 records
        ' at 100 Hz is 0.25 s. The number of pages to read is then Floor(120 / 0.25) + 1 = 481,
        ' capped at pageLength - 1.
        myTimePerPage = Math.Floor(256 / channelCount) / sampleRate
        myFileLength = Math.Floor(myFileLengthInSec / myTimePerPage) + 1
        If myFileLength >= pageLength Then
            myFileLength = pageLength - 1
        End If

        '' figure out which page is the last page that has real data
        endPage = realTimeData.dataAcqPage - 1
        ' endPage is the last page holding data, one before the current write page. When the write
        ' page is 0 it is set to the last page of the device, pageLength - 1.
        If (endPage < 0) Then
            endPage = pageLength - 1
        End If

        ' The start page is endPage minus the page count. With endPage 479 and 481 pages the
        ' result is -2. If memory has wrapped, -2 + 32768 gives page 32766 and reading runs across
        ' the wrap; if not, reading starts at page 0. With endPage 999 and 600 pages, reading
        ' starts at 399.
        pageOffset = endPage - myFileLength
        If pageOffset < 0 Then
            calcPageOffset = pageOffset + pageLength
            If realTimeData.dataAcqWrapFlag = 0 Then
                calcPageOffset = 0
            End If
        Else
            calcPageOffset = pageOffset
        End If

        ' pageStart only counts pages processed, for the progress text; the flash address read is
        ' calcPageOffset.
        pageStart = 0


        saveCsvDlg.InitialDirectory = directoryForCsv
        saveCsvDlg.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        saveCsvDlg.DefaultExt = ".csv"
        ' No overwrite prompt from the dialog, because the chosen name is only a base. Each
        ' numbered file is checked for existence before it is written.
        saveCsvDlg.OverwritePrompt = False
        saveCsvDlg.FilterIndex = 1

        If saveCsvDlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            If Not saveCsvDlg.FileName = "" Then

                cancelFlag = False

                fileName = saveCsvDlg.FileName
                ' Remembered so that the next dialog opens in the same folder.
                directoryForCsv = System.IO.Path.GetDirectoryName(fileName)

                extraText = ".csv"

                ' Cuts the extension off to get the base name. IndexOf is zero-based and Mid is
                ' one-based, so the index equals the number of characters to keep. For
                ' C:\log\run.csv the index is 10 and Mid returns C:\log\run.
                extensionPosition = fileName.IndexOf(".csv", StringComparison.OrdinalIgnoreCase)
                fileName = Mid(fileName, 1, extensionPosition)

                lastPageFlag = False

                cancelFlag = False

                ' One pass per output file. The inner loop ends a file at a next-file marker, a
                ' decode error or the last page; only the last page or a cancel ends this outer
                ' loop.
                Do While (Not lastPageFlag) And (Not cancelFlag)

                    ' Files are named base_001.csv, base_002.csv and so on, numbered by myCount.
                    fileName2 = fixNumber(myCount)
                    newFileName = fileName + "_" + fileName2 + extraText

                    If myCount = 1 Then
                        ' fileName2 is reused as the text of the success message: the single path
                        ' for one file, or the pattern base_###.csv once more than one file has
                        ' been written.
                        fileName2 = "File saved to: " + newFileName
                    Else
                        fileName2 = "Files saved to: " + vbCrLf + fileName + "_###" & extraText
                    End If

                    fileNameSave = newFileName
                    saveFileFlag = True
                    ' Declining to replace an existing file cancels the whole transfer, not just
                    ' this one file.
                    If FileExists(newFileName) Then
                        answer = frmMain.myMsgBox("File " + newFileName + " already exists!" & vbCrLf & "Do you want to replace it?", myMsgBoxType.YesNo)
                        If answer <> myMsgBoxAnswer.Yes Then
                            saveFileFlag = False
                            cancelFlag = True
                        End If
                    End If
                    If saveFileFlag Then
                        ' StreamWriter on a path creates the file or overwrites an existing one,
                        ' which is why the existence check comes first.
                        Using MyWriter As New System.IO.StreamWriter(newFileName)

                            headerFlag = True
                            moveOnFlag = True

                            ' The shared time accumulators are reset for each file, so every CSV's
                            ' time column starts at 0.
                            dataAcquisitionTime = 0.0F
                            dataAcquisitionTcnt = 0.0F
                            dataAcquisitionTcntOld = 0.0F

                            ' frmMain.Timer1 stays off and the wait cursor stays on for the whole
                            ' transfer, across all files. Both are restored only after the outer
                            ' loop ends.
                            frmMain.Timer1.Enabled = False
                            frmMain.Cursor = Cursors.WaitCursor

                            endOfFileFlag = False
                            errorCount = 0
                            Label3.Visible = True
                            fileLengthLabel.Visible = False
                            ' Swaps Get File for Cancel and disables the other buttons. DoEvents
                            ' lets the labels and buttons repaint before the blocking reads begin.
                            SetupEnable(False)
                            Application.DoEvents()

                            Do While (Not endOfFileFlag And Not cancelFlag)

                                ' Progress is pages processed against pages requested, with the
                                ' attempt number added when the previous pass failed.
                                Label3.Text = "  Reading Page " & pageStart.ToString("F0") & " of " & myFileLength.ToString("F0")
                                If errorCount > 0 Then
                                    Label3.Text = Label3.Text + " attempt " + CStr(errorCount + 1)
                                End If

                                result = True
                                ' At the start of each file, header pages 0 to 3 are read, each up
                                ' to three times. Each time, the 256 bytes left in
                                ' dataAcquisitionPage are copied into dataAcqHeader in order;
                                ' checkSum is only the write index. The result left by page 3
                                ' gates the first data page read.
                                If headerFlag Then
                                    checkSum = 0
                                    For x = 0 To 3
                                        ' Each retry raises errorCount before calling again, and
                                        ' the count is handed to the read through LowByteUI.
                                        result = frmEthernet.ReadDataAcqHeader(x, LowByteUI(errorCount))
                                        If result = False Then
                                            errorCount += 1
                                            result = frmEthernet.ReadDataAcqHeader(x, LowByteUI(errorCount))
                                            If result = False Then
                                                errorCount += 1
                                                result = frmEthernet.ReadDataAcqHeader(x, LowByteUI(errorCount))
                                            End If
                                        End If
                                        For y = 0 To 255
                                            dataAcqHeader(checkSum) = dataAcquisitionPage(y)
                                            checkSum += 1
                                        Next

                                    Next
                                    ' Parses the header and writes the CSV column row.
                                    ' DecodeFileHeader also sets dataAcquisitionListCount, which
                                    ' fixes the record size DecodePage uses for every page of this
                                    ' file.
                                    decodeErrorFlag = DecodePage(True, MyWriter)
                                    headerFlag = False
                                End If      'header flag

                                If result Then
                                    ' Set before the read so DecodeData knows which page it is
                                    ' decoding. Each page is read up to three times in a row
                                    ' before this pass counts as failed.
                                    myCurrentPage = calcPageOffset
                                    result = frmEthernet.ReadDataAcqPage(calcPageOffset, LowByteUI(errorCount))
                                    If result = False Then
                                        result = frmEthernet.ReadDataAcqPage(calcPageOffset, LowByteUI(errorCount))
                                        If result = False Then
                                            result = frmEthernet.ReadDataAcqPage(calcPageOffset, LowByteUI(errorCount))
                                        End If
                                    End If
                                End If
                                If result Then
                                    debugData = calcPageOffset
                                    decodeErrorFlag = DecodePage(False, MyWriter)

                                    ' A next-file marker from DecodeData, on a page other than
                                    ' page 0, closes this CSV: the count goes up and the header is
                                    ' read again. The offset still advances below, so the next
                                    ' file starts on the following page.
                                    If (timeForNextFileFlag) And (myValidDataFlag) Then
                                        timeForNextFileFlag = False
                                        myCount = myCount + 1
                                        headerFlag = True
                                        endOfFileFlag = True
                                    End If

                                    If decodeErrorFlag Then
                                        endOfFileFlag = True
                                    End If

                                    ' Advance and wrap: after page pageLength - 1 comes page 0,
                                    ' for example 32767 to 0.
                                    calcPageOffset += 1
                                    pageStart += 1
                                    errorCount = 0
                                    If calcPageOffset = pageLength Then
                                        calcPageOffset = 0
                                    End If
                                    ' The test follows the increment, so the run stops once the
                                    ' next page to read would be endPage. Pages from the start
                                    ' offset up to endPage - 1 are read, and lastPageFlag also
                                    ' ends the outer file loop.
                                    If calcPageOffset = endPage Then
                                        endOfFileFlag = True
                                        lastPageFlag = True
                                    End If
                                Else
                                    System.Diagnostics.Debug.Print("error Count " + CStr(errorCount) + " page " + CStr(calcPageOffset))
                                    ' A failed pass raises errorCount. Starting from 0, the ninth
                                    ' failure in a row makes it 9 and the page is skipped. With
                                    ' three read calls per pass, one page gets up to 27 read
                                    ' attempts. errorFlag then turns the final message into a
                                    ' possible data loss warning.
                                    errorCount += 1
                                    If errorCount > 8 Then
                                        calcPageOffset += 1
                                        pageStart += 1
                                        If calcPageOffset = pageLength Then
                                            calcPageOffset = 0
                                        End If
                                        errorCount = 0
                                        errorFlag = True
                                        ' A skipped page can also be the one before endPage, so
                                        ' the end test is repeated on this path.
                                        If calcPageOffset = endPage Then
                                            endOfFileFlag = True
                                            lastPageFlag = True
                                        End If
                                    End If
                                End If
                                ' Handles pending events once per page, so a Cancel click and the
                                ' progress text are processed during the transfer.
                                System.Windows.Forms.Application.DoEvents()
                            Loop
                            MyWriter.Close()
                        End Using

                    End If


                Loop

                frmMain.Cursor = Cursors.Default
                frmMain.Timer1.Enabled = True
                ' Refreshes the directory after the transfer, whether or not it was cancelled
                ' partway.
                ReadDataAcqDirectory()
            Else
                cancelFlag = False
            End If
        Else
            ' Dismissing the dialog sets cancelFlag, so the canceled message is shown even though
            ' no transfer started.
            cancelFlag = True
        End If
        Label3.Visible = False
        fileLengthLabel.Visible = True

        If cancelFlag Then
            frmMain.myMsgBox("File Transfer Canceled!", myMsgBoxType.Critical)
        Else
            If decodeErrorFlag = False Then
                ' Success needs the offset to have reached endPage and no page to have been
                ' skipped. A cancel is reported before this check, and a set decodeErrorFlag shows
                ' no message here.
                If calcPageOffset = endPage And (errorFlag = False) Then
                    frmMain.myMsgBox("File Transfer Success! " & vbCrLf & vbCrLf + fileName2 & vbCrLf, myMsgBoxType.Ok)
                Else
                    frmMain.myMsgBox("File Transfer Error!" & vbCrLf & "Possible loss of data", myMsgBoxType.Critical)
                End If

            End If
        End If

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub appendTuneFileToDataAcqFile(ByVal fileName As String)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '======================================================================================================
        Dim stream1 As New System.IO.FileStream(fileName, System.IO.FileMode.Append)
        '======================================================================================================
        Using writer As New System.IO.BinaryWriter(stream1)
            ' Appends ten line breaks, an end-of-data line and ten more line breaks to the end of
            ' the existing file.
            For z = 0 To 9
                writer.Write(vbCrLf)
            Next
            writer.Write("This is the end of the data!")
            For z = 0 To 9
                writer.Write(vbCrLf)
            Next
            ' The writer is closed, and with it the FileStream it wraps, before SaveDataToFile
            ' opens the same file to append more.
            writer.Close()
        End Using
        '======================================================================================================
        frmMain.SaveDataToFile(fileName, True)

    End Sub
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub SetupEnable(ByVal flag As Boolean)
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        BulkButton.Enabled = flag
        ' With False, during a transfer, it disables the file and bulk buttons, swaps Get File for
        ' Cancel and disables Start. With True it enables them again, while Start stays disabled
        ' until updateStartButton enables it.
        getFileButton.Enabled = flag
        GetDirectoryButton.Enabled = flag
        StartButton.Enabled = False
        myCancelButton.Visible = Not flag
        getFileButton.Visible = flag
        ' Applied after the changes, so password restrictions still hold.
        setupPasswordFeatures()

    End Sub
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub setupPasswordFeatures()
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If passwordValidFlag = False Then
            ' Only disables controls; with a valid password this method changes nothing.
            eraseButton.Enabled = False
            StartButton.Enabled = False
            ChannelButton.Enabled = False
            frame.Enabled = False
        End If

    End Sub
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function DecodePage(ByVal headerFlag As Boolean, ByVal sw As System.IO.StreamWriter, Optional ByVal secondHeaderPageFlag As Boolean = False) As Boolean
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim x As Integer
        Dim line As String
        ' Holds one record plus padding: 257 bytes, indexes 0 to 256, all handed to DecodeData.
        Dim pageData(256) As Byte
        Dim errorFlag As Boolean
        Dim lastPageFlag As Boolean
        errorFlag = False

        ' Header mode decodes dataAcqHeader, not dataAcquisitionPage, writes the column row and
        ' skips the record loop. initTimeFlag is set so the file's first data row starts the
        ' clock.
        If headerFlag Then
            initTimeFlag = True
            line = DecodeFileHeader(dataAcqHeader)

            ' An empty header line means a marker check failed. The error is returned to the
            ' caller after that empty line has been written.
            If line = "" Then
                errorFlag = True
            End If

            sw.WriteLine(line)
            x = 0

            lastPageFlag = True

        Else
            lastPageFlag = False
            x = 0
        End If

        If errorFlag Then lastPageFlag = True

        ' Records are dataAcquisitionListCount * 2 bytes long and packed from byte 0. With a count
        ' of 5 (10 bytes), records start at 0, 10, up to 240. After 240, x is 250, which exceeds
        ' 256 - 10 = 246, so 25 records are decoded: the same 256 \ 10 that computeFileLength
        ' assumes.
        Do While lastPageFlag = False

            i = 0
            ' The inclusive loop copies one byte more than the record size; DecodeData reads only
            ' as far as the enabled channels reach.
            For j = x To x + dataAcquisitionListCount * 2
                pageData(i) = dataAcquisitionPage(j)
                i += 1
            Next
            ' The rest of pageData is filled with 0xFF so nothing from an earlier record is left
            ' behind.
            For k = i To UBound(pageData)
                pageData(k) = &HFF
            Next
            x += dataAcquisitionListCount * 2
            line = DecodeData(pageData, initTimeFlag)
            ' initTimeFlag stays set across erased or marker records, which return empty rows, so
            ' the time reference comes from the first record actually written.
            If Not line = "" Then
                initTimeFlag = False
            End If

            If Not line = "" Then sw.WriteLine(line)

            If (x > (256 - dataAcquisitionListCount * 2)) Then
                lastPageFlag = True
            End If
        Loop

        Return errorFlag

    End Function
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function DecodeFileHeader(ByVal x() As Byte) As String
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '======================================================================================================
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim lineData As String

        '======================================================================================================
        Dim successFlag As Boolean

        successFlag = True

        lineData = ""
        ' The record size count starts at 1 for the two time bytes; each enabled field below adds
        ' its number of 2-byte slots.
        dataAcquisitionListCount = 1
        ' Block 1 layout, read only when its two marker bytes match. Byte 2 is the file number,
        ' bytes 3 to 14 are save-list bytes 0 to 11, and bytes 15 to 20 are unit types and
        ' enables. The name and calibration tables start at byte 21.
        If x(0) = &HAA And x(1) = &H55 Then
            lineData = "Time (sec),"
            dataAcquisitionFileNumber = x(2)
            dataAcquisitionSaveList(0) = x(3)
            dataAcquisitionSaveList(1) = x(4)
            dataAcquisitionSaveList(2) = x(5)
            dataAcquisitionSaveList(3) = x(6)
            dataAcquisitionSaveList(4) = x(7)
            dataAcquisitionSaveList(5) = x(8)
            dataAcquisitionSaveList(6) = x(9)
            dataAcquisitionSaveList(7) = x(10)
            dataAcquisitionSaveList(8) = x(11)
            dataAcquisitionSaveList(9) = x(12)
            dataAcquisitionSaveList(10) = x(13)
            dataAcquisitionSaveList(11) = x(14)

            dataAcquisitionPressureType = x(15)
            dataAcquisitionTemperatureType = x(16)
            dataAcquisitionUser1Enable = x(17)
            dataAcquisitionFrequencyEnable = x(18)
            dataAcquisitionDistanceType = x(19)
            dataAcquisitionUser2enable = x(20)

            ' Eight analog entries of 8 name bytes, 4 scale bytes and 4 offset bytes take bytes 21
            ' to 148. Four frequency entries of 8 name bytes and 4 scale bytes then take bytes 149
            ' to 196.
            j = 21
            For i = 0 To 7
                For k = 0 To 7
                    dataAcquisitionAnalogName(i).nameArray(k) = x(j)
                    j += 1

                Next
                dataAcquisitionAnalogName(i).nameString = ByteArrayToString(dataAcquisitionAnalogName(i).nameArray)

                For k = 0 To 3
                    dataAcquisitionAnalogScale(i).calArray(k) = x(j)
                    j += 1
                Next
                For k = 0 To 3
                    dataAcquisitionAnalogOffset(i).calArray(k) = x(j)
                    j += 1
                Next
                ' Scale and offset arrive as four raw bytes each and are converted to Single once
                ' the whole entry has been read.
                dataAcquisitionAnalogScale(i).calValue = ByteArrayToSingle(dataAcquisitionAnalogScale(i).calArray)
                dataAcquisitionAnalogOffset(i).calValue = ByteArrayToSingle(dataAcquisitionAnalogOffset(i).calArray)
            Next

            For i = 0 To 3
                For k = 0 To 7
                    dataAcquisitionFrequencyName(i).nameArray(k) = x(j)
                    j += 1
                Next
                dataAcquisitionFrequencyName(i).nameString = ByteArrayToString(dataAcquisitionFrequencyName(i).nameArray)
                For k = 0 To 3
                    dataAcquisitionFrequencyScale(i).calArray(k) = x(j)
                    j += 1
                Next

                dataAcquisitionFrequencyScale(i).calValue = ByteArrayToSingle(dataAcquisitionFrequencyScale(i).calArray)

            Next

            ' Byte 197 is skipped; the eight user type and channel pairs then take bytes 198 to
            ' 213.
            j += 1
            For i = 0 To 7
                dataAcquisitionUserType(i) = x(j)
                dataAcquisitionUserChannel(i) = x(j + 1)
                j = j + 2
            Next
            ' These reads are relative to j = 214 and start at j + 1, so byte 214 is skipped.
            ' Display type is at 215, and the two stoichiometric ratios at 216 to 219, each high
            ' byte times 256 plus low byte over 100; bytes 5 and 190 give 14.7. The
            ' secondary-table flag is at 220, and save-list bytes 12 to 14 at 221 to 223.
            dataAcquisitionLambdaDisplayType = x(j + 1)
            dataAcquisitionLambdaPrimaryStochRatio = (x(j + 2) * 256 + x(j + 3)) / 100.0
            dataAcquisitionLambdaSecondaryStochRatio = (x(j + 4) * 256 + x(j + 5)) / 100.0
            dataAcquisitionUseSecondaryTables = x(j + 6)
            dataAcquisitionSaveList(12) = x(j + 7)
            dataAcquisitionSaveList(13) = x(j + 8)
            dataAcquisitionSaveList(14) = x(j + 9)

            ' j becomes 224. Analog range codes are at 224 to 231, save-list bytes 15 to 19 at 232
            ' to 236, closed-loop types and flags at 237 to 252, and save-list bytes 20 and 21 at
            ' 253 and 254, all inside the first 256-byte page.
            j += 10

            dataAcquisitionAnalogRange(0) = x(j)
            dataAcquisitionAnalogRange(1) = x(j + 1)
            dataAcquisitionAnalogRange(2) = x(j + 2)
            dataAcquisitionAnalogRange(3) = x(j + 3)
            dataAcquisitionAnalogRange(4) = x(j + 4)
            dataAcquisitionAnalogRange(5) = x(j + 5)
            dataAcquisitionAnalogRange(6) = x(j + 6)
            dataAcquisitionAnalogRange(7) = x(j + 7)
            j += 8

            dataAcquisitionSaveList(15) = x(j)
            dataAcquisitionSaveList(16) = x(j + 1)
            dataAcquisitionSaveList(17) = x(j + 2)
            dataAcquisitionSaveList(18) = x(j + 3)
            dataAcquisitionSaveList(19) = x(j + 4)

            j += 5

            dataAcquisitionClosedLoopType(0) = x(j)
            dataAcquisitionClosedLoopType(1) = x(j + 1)
            dataAcquisitionClosedLoopType(2) = x(j + 2)
            dataAcquisitionClosedLoopType(3) = x(j + 3)
            dataAcquisitionClosedLoopType(4) = x(j + 4)
            dataAcquisitionClosedLoopType(5) = x(j + 5)
            dataAcquisitionClosedLoopType(6) = x(j + 6)
            dataAcquisitionClosedLoopType(7) = x(j + 7)
            dataAcquisitionClosedLoopFlag(0) = x(j + 8)
            dataAcquisitionClosedLoopFlag(1) = x(j + 9)
            dataAcquisitionClosedLoopFlag(2) = x(j + 10)
            dataAcquisitionClosedLoopFlag(3) = x(j + 11)
            dataAcquisitionClosedLoopFlag(4) = x(j + 12)
            dataAcquisitionClosedLoopFlag(5) = x(j + 13)
            dataAcquisitionClosedLoopFlag(6) = x(j + 14)
            dataAcquisitionClosedLoopFlag(7) = x(j + 15)

            j += 16

            dataAcquisitionSaveList(20) = x(j)
            dataAcquisitionSaveList(21) = x(j + 1)

        Else
            successFlag = False
        End If

        ' Block 2 starts on the second header page and is parsed only if block 1 passed. j += 3
        ' skips the markers and one byte, then twelve expander entries of 8 name, 4 scale and 4
        ' offset bytes follow, 192 bytes in all.
        j = 256
        If successFlag And x(j) = &HBB And x(j + 1) = &H66 Then
            j += 3
            For i = 0 To 11
                For k = 0 To 7
                    dataAcquisitionDataExpander(i).nameArray(k) = x(j)
                    j += 1
                Next

                For k = 0 To 3
                    dataAcquisitionDataExpander(i).scaleArray(k) = x(j)
                    j += 1
                Next
                For k = 0 To 3
                    dataAcquisitionDataExpander(i).offsetArray(k) = x(j)
                    j += 1
                Next
                ' Expander names are trimmed, unlike the analog and frequency names.
                dataAcquisitionDataExpander(i).nameString = Trim(ByteArrayToString(dataAcquisitionDataExpander(i).nameArray))

                dataAcquisitionDataExpander(i).scaleValue = ByteArrayToSingle(dataAcquisitionDataExpander(i).scaleArray)
                dataAcquisitionDataExpander(i).offsetValue = ByteArrayToSingle(dataAcquisitionDataExpander(i).offsetArray)
            Next
        Else
            successFlag = False
        End If

        ' Block 3 starts at byte 512: one type byte per user input, then 8 name bytes per input,
        ' the count taken from the bounds of dataAcquisitionUserInputType.
        j = 512
        If successFlag And x(j) = &HCC And x(j + 1) = &H77 Then
            j += 3

            For i = 0 To UBound(dataAcquisitionUserInputType)
                dataAcquisitionUserInputType(i) = x(j)
                j += 1
            Next

            For i = 0 To UBound(dataAcquisitionUserInputType)

                For k = 0 To 7
                    dataAcquisitionUserInputName(i).nameArray(k) = x(j)
                    j += 1
                Next

                dataAcquisitionUserInputName(i).nameString = ByteArrayToString(dataAcquisitionUserInputName(i).nameArray)

            Next

        Else
            successFlag = False

        End If

        ' Block 4 at byte 768 contributes only its markers; all four blocks must match before any
        ' column names are built.
        j = 768
        If successFlag And x(j) = &HDD And x(j + 1) = &H88 Then
        Else
            successFlag = False

        End If

        ' Column names and the record size come only from save-list bits, in a fixed order that
        ' DecodeData follows slot by slot. Adding or moving a field here needs the same change
        ' there. Some single slots produce several columns, such as the digital inputs, outputs,
        ' over-current flags and PWM pairs.
        If successFlag Then

            If (dataAcquisitionSaveList(0) And &H1) Then
                lineData = lineData + "RPM" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And &H2) Then
                lineData = lineData + "RPM Rate (RPM/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And &H4) Then
                lineData = lineData + "Air Temp "
                If dataAcquisitionTemperatureType = 0 Then
                    lineData = lineData + "(F)" + ","
                Else
                    lineData = lineData + "(C)" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And &H8) Then
                lineData = lineData + "Coolant Temp "
                If dataAcquisitionTemperatureType = 0 Then
                    lineData = lineData + "(F)" + ","
                Else
                    lineData = lineData + "(C)" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And &H10) Then
                lineData = lineData + "TPS (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And &H20) Then
                lineData = lineData + "TPS Rate (%/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And &H40) Then
                lineData = lineData + "MAP "
                If dataAcquisitionPressureType = 0 Then
                    lineData = lineData + "(psi)" + ","
                Else
                    lineData = lineData + "(kPa)" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And &H80) Then
                lineData = lineData + "MAP Rate "
                If dataAcquisitionPressureType = 0 Then
                    lineData = lineData + "(psi/sec)" + ","
                Else
                    lineData = lineData + "(kPa/sec)" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And &H1) Then
                lineData = lineData + "MAF (gram/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And &H2) Then
                lineData = lineData + "MAF Load (gram/rev)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And &H4) Then
                lineData = lineData + "MAF Load Rate (gram/rev/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And &H8) Then
                lineData = lineData + "Barometer "
                If dataAcquisitionPressureType = 0 Then
                    lineData = lineData + "(psi)" + ","
                Else
                    lineData = lineData + "(kPa)" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And &H10) Then
                lineData = lineData + "Battery Volt (V)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And &H20) Then
                lineData = lineData + "Fuel Flow (grams/hr)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And &H40) Then
                lineData = lineData + "Fuel Consumption (grams)" + ","
                ' Fuel consumption adds two to the count because its value takes four bytes,
                ' matching i += 4 in DecodeData.
                dataAcquisitionListCount = dataAcquisitionListCount + 2
            End If
            If (dataAcquisitionSaveList(1) And &H80) Then
                lineData = lineData + "Fuel Flow Correction Factor" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And &H1) Then
                lineData = lineData + "Fuel Open Time (ms)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And &H2) Then
                lineData = lineData + "Fuel Duty Cycle (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And &H4) Then
                lineData = lineData + "Fuel Angle (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And &H8) Then
                lineData = lineData + "Accel Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And &H10) Then
                lineData = lineData + "Starting Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And &H20) Then
                lineData = lineData + "Air Temp Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And &H40) Then
                lineData = lineData + "Coolant Temp Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And &H80) Then
                lineData = lineData + "Barometer Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And &H1) Then
                lineData = lineData + "Map Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And &H2) Then
                lineData = lineData + "U1: " + dataAcquisitionUserInputName(0).nameString + " Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And &H4) Then
                lineData = lineData + "U2: " + dataAcquisitionUserInputName(1).nameString + " Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And &H8) Then
                lineData = lineData + "U3: " + dataAcquisitionUserInputName(2).nameString + " Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And &H10) Then
                lineData = lineData + "U4: " + dataAcquisitionUserInputName(3).nameString + " Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And &H20) Then
                lineData = lineData + "U5: " + dataAcquisitionUserInputName(4).nameString + " Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And &H40) Then
                lineData = lineData + "U6: " + dataAcquisitionUserInputName(5).nameString + " Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And &H80) Then
                lineData = lineData + "U7: " + dataAcquisitionUserInputName(6).nameString + " Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And &H1) Then
                lineData = lineData + "U8: " + dataAcquisitionUserInputName(7).nameString + " Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And &H2) Then
                lineData = lineData + "Ignition Angle (DBTDC)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And &H4) Then
                lineData = lineData + "Air Temp Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And &H8) Then
                lineData = lineData + "Coolant Temp Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And &H10) Then
                lineData = lineData + "Digital Input Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And &H20) Then
                lineData = lineData + "Digital Input Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And &H40) Then
                lineData = lineData + "U1: " + dataAcquisitionUserInputName(0).nameString + " Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And &H80) Then
                lineData = lineData + "U2: " + dataAcquisitionUserInputName(1).nameString + " Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And &H1) Then
                lineData = lineData + "U3: " + dataAcquisitionUserInputName(2).nameString + " Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And &H2) Then
                lineData = lineData + "U4: " + dataAcquisitionUserInputName(3).nameString + " Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And &H4) Then
                lineData = lineData + "U5: " + dataAcquisitionUserInputName(4).nameString + " Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And &H8) Then
                lineData = lineData + "U6: " + dataAcquisitionUserInputName(5).nameString + " Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And &H10) Then
                lineData = lineData + "U7: " + dataAcquisitionUserInputName(6).nameString + " Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And &H20) Then
                lineData = lineData + "U8: " + dataAcquisitionUserInputName(7).nameString + " Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And &H40) Then
                lineData = lineData + "Traction Control Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And &H80) Then
                lineData = lineData + "Launch Control Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' One 2-byte slot yields eight columns of 0 or 1, one per input bit.
            If (dataAcquisitionSaveList(6) And &H1) Then
                For i = 0 To 7
                    lineData = lineData + "Digital Input #" + CStr(i + 1) + ","
                Next
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And &H2) Then
                lineData = lineData + dataAcquisitionAnalogName(0).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And &H4) Then
                lineData = lineData + dataAcquisitionAnalogName(1).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And &H8) Then
                lineData = lineData + dataAcquisitionAnalogName(2).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And &H10) Then
                lineData = lineData + dataAcquisitionAnalogName(3).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And &H20) Then
                ' With user input 1 enabled, analog 5 is labelled as a temperature in the logged
                ' unit, matching the temperature path in DecodeData.
                If dataAcquisitionUser1Enable > 0 Then
                    lineData = lineData + Trim(dataAcquisitionAnalogName(4).nameString)
                    If dataAcquisitionTemperatureType = 0 Then
                        lineData = lineData + " (F),"
                    Else
                        lineData = lineData + " (C),"
                    End If
                Else
                    lineData = lineData + dataAcquisitionAnalogName(4).nameString + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And &H40) Then
                lineData = lineData + dataAcquisitionAnalogName(5).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And &H80) Then
                ' Same switch for analog 7, controlled by user input 2.
                If dataAcquisitionUser2enable > 0 Then
                    lineData = lineData + Trim(dataAcquisitionAnalogName(6).nameString)
                    If dataAcquisitionTemperatureType = 0 Then
                        lineData = lineData + " (F),"
                    Else
                        lineData = lineData + " (C),"
                    End If
                Else
                    lineData = lineData + dataAcquisitionAnalogName(6).nameString + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And &H1) Then
                lineData = lineData + dataAcquisitionAnalogName(7).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And &H2) Then
                lineData = lineData + dataAcquisitionFrequencyName(0).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And &H4) Then
                lineData = lineData + dataAcquisitionFrequencyName(1).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And &H8) Then
                lineData = lineData + dataAcquisitionFrequencyName(2).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And &H10) Then
                lineData = lineData + dataAcquisitionFrequencyName(3).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' One slot yields ten output columns, which DecodeData takes from eight bits of the
            ' first byte and two bits of the second.
            If (dataAcquisitionSaveList(7) And &H20) Then
                For i = 0 To 9
                    lineData = lineData + "Digital Output #" + CStr(i + 1) + ","
                Next
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And &H40) Then
                For i = 0 To 9
                    lineData = lineData + "Digital Output Over Current #" + CStr(i + 1) + ","
                Next
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And &H80) Then
                lineData = lineData + "Digital Output Current (A)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And &H1) Then
                lineData = lineData + "IAC Position" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And &H2) Then
                lineData = lineData + "IAC RPM" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' Two columns from one slot: DecodeData writes the second byte as the state and the
            ' first byte halved.
            If (dataAcquisitionSaveList(8) And &H4) Then
                lineData = lineData + "IAC State" + ","
                lineData = lineData + "IAC Adaptive Offset" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And &H8) Then
                lineData = lineData + "IAC Position Desired" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' One slot yields sixteen columns: eight injector bits from the first byte and eight
            ' coil bits from the second.
            If (dataAcquisitionSaveList(8) And &H10) Then
                For i = 0 To 7
                    lineData = lineData + "Injector Over Current #" + CStr(i + 1) + ","
                Next
                For i = 0 To 7
                    lineData = lineData + "Coil Over Current #" + CStr(i + 1) + ","
                Next
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And &H20) Then
                lineData = lineData + "System Temperature "
                If dataAcquisitionTemperatureType = 0 Then
                    lineData = lineData + "(F)" + ","
                Else
                    lineData = lineData + "(C)" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And &H40) Then
                lineData = lineData + "Sensor Error" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' Two columns from one slot, one bit taken from each byte.
            If (dataAcquisitionSaveList(8) And &H80) Then
                lineData = lineData + "Open Time Clip" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
                lineData = lineData + "Charge Time Clip" + ","
            End If
            If (dataAcquisitionSaveList(9) And &H1) Then
                lineData = lineData + "Driven Wheel Speed #1 (ft/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And &H2) Then
                lineData = lineData + "Driven Wheel Speed #2 (ft/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And &H4) Then
                lineData = lineData + "Avg Driven Wheel Speed (ft/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And &H8) Then
                lineData = lineData + "Non Driven Wheel Speed #1 (ft/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And &H10) Then
                lineData = lineData + "Non Driven Wheel Speed #2 (ft/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And &H20) Then
                lineData = lineData + "Avg Non Driven Wheel Speed (ft/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And &H40) Then
                lineData = lineData + "Percent Slip" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And &H80) Then
                lineData = lineData + "Driven Wheel Speed Rate of Change (ft/sec/sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And &H1) Then
                lineData = lineData + "Traction Control Compenstation - Ignition Cut (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And &H2) Then
                lineData = lineData + "Traction Control Desired Percent Slip" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And &H4) Then
                lineData = lineData + "Traction Control Desired Wheel Speed Rate of Change" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And &H8) Then
                ' Display type 1 names the lambda columns as AFR; fixLambda applies the same test
                ' when scaling the values.
                If dataAcquisitionLambdaDisplayType = 1 Then
                    lineData = lineData + "Measured AFR #1" + ","
                Else
                    lineData = lineData + "Measured Lambda #1" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And &H10) Then
                If dataAcquisitionLambdaDisplayType = 1 Then
                    lineData = lineData + "Measured AFR #2" + ","
                Else
                    lineData = lineData + "Measured Lambda #2" + ","

                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And &H20) Then
                If dataAcquisitionLambdaDisplayType = 1 Then
                    lineData = lineData + "Target AFR" + ","
                Else
                    lineData = lineData + "Target Lambda" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And &H40) Then
                If dataAcquisitionLambdaDisplayType = 1 Then
                    lineData = lineData + "Measured #1-Target (AFR)" + ","
                Else
                    lineData = lineData + "Measured #1-Target (Lambda)" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And &H80) Then
                If dataAcquisitionLambdaDisplayType = 1 Then
                    lineData = lineData + "Measured #2-Target (AFR)" + ","
                Else
                    lineData = lineData + "Measured #2-Target (Lambda)" + ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And &H1) Then
                lineData = lineData + "Lambda/AFR Status" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And &H2) Then
                lineData = lineData + "Lambda/AFR STF #1 (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And &H4) Then
                lineData = lineData + "Lambda/AFR STF #2 (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And &H8) Then
                lineData = lineData + "Lambda/AFR LTF (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' Each PWM bit covers two duty cycles, one per byte of the slot.
            If (dataAcquisitionSaveList(11) And &H10) Then
                lineData = lineData + "PWM Duty Cycle % #1" + ","
                lineData = lineData + "PWM Duty Cycle % #2" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And &H20) Then
                lineData = lineData + "PWM Duty Cycle % #3" + ","
                lineData = lineData + "PWM Duty Cycle % #4" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And &H40) Then
                lineData = lineData + "PWM Duty Cycle % #5" + ","
                lineData = lineData + "PWM Duty Cycle % #6" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And &H80) Then
                lineData = lineData + "PWM Duty Cycle % #7" + ","
                lineData = lineData + "PWM Duty Cycle % #8" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And &H1) Then
                lineData = lineData + dataAcquisitionDataExpander(0).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And &H2) Then
                lineData = lineData + dataAcquisitionDataExpander(1).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And &H4) Then
                lineData = lineData + dataAcquisitionDataExpander(2).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And &H8) Then
                lineData = lineData + dataAcquisitionDataExpander(3).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And &H10) Then
                lineData = lineData + dataAcquisitionDataExpander(4).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And &H20) Then
                lineData = lineData + dataAcquisitionDataExpander(5).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And &H40) Then
                lineData = lineData + dataAcquisitionDataExpander(6).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And &H80) Then
                lineData = lineData + dataAcquisitionDataExpander(7).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(13) And &H1) Then
                lineData = lineData + dataAcquisitionDataExpander(8).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(13) And &H2) Then
                lineData = lineData + dataAcquisitionDataExpander(9).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(13) And &H4) Then
                lineData = lineData + dataAcquisitionDataExpander(10).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(13) And &H8) Then
                lineData = lineData + dataAcquisitionDataExpander(11).nameString + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Save-list byte 14 fields keep their raw names in the header.
            If (dataAcquisitionSaveList(14) And &H1) Then
                lineData = lineData + "siExtra[0]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And &H2) Then
                lineData = lineData + "siExtra[1]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And &H4) Then
                lineData = lineData + "siExtra[2]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And &H8) Then
                lineData = lineData + "siExtra[3]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And &H10) Then
                lineData = lineData + "uiExtra[0]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And &H20) Then
                lineData = lineData + "uiExtra[1]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And &H40) Then
                lineData = lineData + "uiExtra[2]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And &H80) Then
                lineData = lineData + "uiExtra[3]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(15) And &H1) Then
                lineData = lineData + "pwmCtrlDesired[1]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And &H2) Then
                lineData = lineData + "pwmCtrlDesired[2]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And &H4) Then
                lineData = lineData + "pwmCtrlDesired[3]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And &H8) Then
                lineData = lineData + "pwmCtrlDesired[4]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And &H10) Then
                lineData = lineData + "pwmCtrlDesired[5]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(15) And &H20) Then
                lineData = lineData + "pwmCtrlDesired[6]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And &H40) Then
                lineData = lineData + "pwmCtrlDesired[7]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And &H80) Then
                lineData = lineData + "pwmCtrlDesired[8]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(16) And &H1) Then
                lineData = lineData + "Analog #1 (volts)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And &H2) Then
                lineData = lineData + "Analog #2 (volts)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And &H4) Then
                lineData = lineData + "Analog #3 (volts)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(16) And &H8) Then
                lineData = lineData + "Analog #4 (volts)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(16) And &H10) Then
                lineData = lineData + "Analog #5 (volts)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And &H20) Then
                lineData = lineData + "Analog #6 (volts)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And &H40) Then
                lineData = lineData + "Analog #7 (volts)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And &H80) Then
                lineData = lineData + "Analog #8 (volts)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(17) And &H1) Then
                lineData = lineData + "pwmCtrlMeasured[1]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And &H2) Then
                lineData = lineData + "pwmCtrlMeasured[2]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And &H4) Then
                lineData = lineData + "pwmCtrlMeasured[3]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And &H8) Then
                lineData = lineData + "pwmCtrlMeasured[4]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(17) And &H10) Then
                lineData = lineData + "pwmCtrlMeasured[5]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1

            End If

            If (dataAcquisitionSaveList(17) And &H20) Then
                lineData = lineData + "pwmCtrlMeasured[6]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And &H40) Then
                lineData = lineData + "pwmCtrlMeasured[7]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And &H80) Then
                lineData = lineData + "pwmCtrlMeasured[8]" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If


            If (dataAcquisitionSaveList(18) And &H1) Then
                lineData = lineData + "Accel Base Comp (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And &H2) Then
                lineData = lineData + "Accel Time (sec)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And &H4) Then
                lineData = lineData + "Accel Load Comp (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And &H8) Then
                lineData = lineData + "Accel Temp Comp (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And &H10) Then
                lineData = lineData + "Accel RPM Comp (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And &H20) Then
                lineData = lineData + "IAC Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And &H40) Then
                lineData = lineData + "Crank Error Count" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And &H80) Then
                lineData = lineData + "Power On Count" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And &H1) Then
                lineData = lineData + "Cylinder #1 Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And &H2) Then
                lineData = lineData + "Cylinder #2 Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And &H4) Then
                lineData = lineData + "Cylinder #3 Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And &H8) Then
                lineData = lineData + "Cylinder #4 Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And &H10) Then
                lineData = lineData + "Cylinder #5 Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And &H20) Then
                lineData = lineData + "Cylinder #6 Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And &H40) Then
                lineData = lineData + "Cylinder #7 Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And &H80) Then
                lineData = lineData + "Cylinder #8 Compensation - Fuel (%)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And &H1) Then
                lineData = lineData + "Cylinder #1 Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And &H2) Then
                lineData = lineData + "Cylinder #2 Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And &H4) Then
                lineData = lineData + "Cylinder #3 Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And &H8) Then
                lineData = lineData + "Cylinder #4 Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And &H10) Then
                lineData = lineData + "Cylinder #5 Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And &H20) Then
                lineData = lineData + "Cylinder #6 Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And &H40) Then
                lineData = lineData + "Cylinder #7 Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And &H80) Then
                lineData = lineData + "Cylinder #8 Compensation - Ignition (deg)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(21) And &H1) Then
                lineData = lineData + "Oil Injection (Pulses per Minute)" + ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

        Else
            ' Any marker mismatch shows an error naming the current output file and returns an
            ' empty line, which DecodePage turns into its error result.
            frmMain.myMsgBox("File Error! " + fileNameSave, myMsgBoxType.Critical)
            lineData = ""
        End If

        Return lineData

    End Function
    Public Function fixLambda(ByVal data As Single) As Single
        ' In AFR display mode, a lambda value is multiplied by the stoichiometric ratio of the
        ' table set in use: 0.95 with a ratio of 14.7 gives 13.965 before two-decimal formatting.
        ' In lambda mode the value passes through unchanged.
        If dataAcquisitionLambdaDisplayType = 1 Then
            If (dataAcquisitionUseSecondaryTables = 1) Then
                fixLambda = data * dataAcquisitionLambdaSecondaryStochRatio
            Else
                fixLambda = data * dataAcquisitionLambdaPrimaryStochRatio
            End If
        Else
            fixLambda = data
        End If

    End Function
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function DecodeData(ByVal x() As Byte, ByVal initTimeFlag As Boolean) As String
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim data As Single
        Dim i As Integer
        Dim lineText As String
        Dim mask As Byte
        Dim successFlag As Boolean

        successFlag = True
        Dim dataFlag As Boolean
        dataFlag = False

        ' The first eight bytes classify the record. Any byte other than 0xFF means it is not
        ' erased, and all eight zero marks a file boundary. Erased and boundary records both
        ' return an empty string, so no row is written for them.
        For i = 0 To 7
            If x(i) <> &HFF Then dataFlag = True
            If x(i) <> &H0 Then successFlag = False
        Next

        ' A boundary counts as valid data only when it is not on page 0.
        If successFlag And dataFlag Then
            If myCurrentPage = 0 Then
                myValidDataFlag = False
            Else
                myValidDataFlag = True

            End If
        End If


        ' A boundary sets the next-file request and suppresses output for this record.
        If successFlag Then
            timeForNextFileFlag = True
            dataFlag = False
        End If

        If dataFlag Then

            ' The time field is a 16-bit big-endian counter. x(0) is a Byte and 256 is an Integer
            ' literal, so the product widens to Integer and cannot overflow a Byte. The same holds
            ' for every high * 256 + low below.
            data = (x(0) * 256) + x(1)
            If initTimeFlag Then
                dataAcquisitionTime = 0.0F
                dataAcquisitionTcnt = data
                dataAcquisitionTcntOld = dataAcquisitionTcnt
            Else
                ' Elapsed time adds the counter difference divided by 800. A negative difference
                ' from counter wraparound gets 65536 added: going from 65500 to 100 gives -65400,
                ' which becomes 136, adding 0.17 s.
                dataAcquisitionTcnt = data
                data = dataAcquisitionTcnt - dataAcquisitionTcntOld
                dataAcquisitionTcntOld = dataAcquisitionTcnt
                If data < 0.0F Then
                    data = 65536.0F + data
                End If
                dataAcquisitionTime = dataAcquisitionTime + data / 800.0
            End If

            ' After the time column, each enabled field appends its value and a comma in header
            ' order while i advances 2 bytes per slot. Any change in field order must be mirrored
            ' in DecodeFileHeader.
            lineText = Format(dataAcquisitionTime, "0.000") & ","

            i = 2

            ' Unsigned fields use high byte * 256 + low byte. Signed fields such as the rates go
            ' through SignedIntConversion on the same two bytes.
            If dataAcquisitionSaveList(0) And &H1 Then
                'RPM
                data = (x(i) * 256) + x(i + 1)
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(0) And &H2 Then
                'RPM Rate (RPM/sec)
                data = SignedIntConversion(x(i), x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If

            ' Temperatures are stored in tenths and converted with (value - 32.2) * 5 / 9 when the
            ' log is in Celsius: 725 gives 72.5, then 22.4.
            If dataAcquisitionSaveList(0) And &H4 Then
                'Air Temp
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                If dataAcquisitionTemperatureType = 1 Then
                    data = (data - 32.2) * 5.0 / 9.0
                End If
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If
            If dataAcquisitionSaveList(0) And &H8 Then
                'Coolant Temp
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                If dataAcquisitionTemperatureType = 1 Then
                    data = (data - 32.2) * 5.0 / 9.0
                End If
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If
            If dataAcquisitionSaveList(0) And &H10 Then
                'TPS (%)
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(0) And &H20 Then
                'TPS Rate (%/sec)
                data = SignedIntConversion(x(i), x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2

            End If

            ' MAP is stored in hundredths, so 1470 gives 14.70; psi2kpa converts it when the log
            ' uses kPa.
            If dataAcquisitionSaveList(0) And &H40 Then
                'MAP (psi)
                data = ((x(i) * 256) + x(i + 1)) / 100.0
                If dataAcquisitionPressureType = 1 Then
                    data = psi2kpa(data)
                End If

                lineText = lineText + Format(data, "0.00") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(0) And &H80 Then
                'MAP Rate (psi/sec)
                data = SignedIntConversion(x(i), x(i + 1))
                If dataAcquisitionPressureType = 1 Then
                    data = psi2kpa(data)
                End If
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            ' MAF is the raw value over 50: 1000 gives 20.00.
            If dataAcquisitionSaveList(1) And &H1 Then
                'MAF (gram/sec)
                data = ((x(i) * 256) + x(i + 1)) / 50.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(1) And &H2 Then
                'MAF Load (gram/rev)
                data = ((x(i) * 256) + x(i + 1)) / 100.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(1) And &H4 Then
                'MAF Load Rate (gram/rev/sec)
                data = SignedIntConversion(x(i), x(i + 1))
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(1) And &H8 Then
                'Barometer (psi)
                data = ((x(i) * 256) + x(i + 1)) / 100.0
                If dataAcquisitionPressureType = 1 Then
                    data = psi2kpa(data)
                End If
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(1) And &H10 Then
                'Battery Volt (V)
                data = ((x(i) * 256) + x(i + 1)) / 100.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(1) And &H20 Then
                'Fuel Flow (grams/hr)
                data = (x(i) * 256) + x(i + 1)
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If

            ' Four bytes, big-endian, built with 256.0 so the arithmetic is Double and a large
            ' count cannot overflow Integer. The total is then divided by 2 and by 3600: 7200000
            ' gives 1000.
            If dataAcquisitionSaveList(1) And &H40 Then
                'Fuel Consumption (grams)
                data = ((x(i) * 256.0 + x(i + 1)) * 256.0 + x(i + 2)) * 256.0 + x(i + 3)
                data = (data / 2.0F / 3600.0F) '2018 oct 25 convert pulse per second to grams conversion rate (hr to one second) = 1 / 3600
                lineText = lineText + Format(data, "0") + ","
                i += 4
            End If

            ' Divided by 1000 and formatted with no decimals, so a raw 1000 prints as 1.
            If dataAcquisitionSaveList(1) And &H80 Then
                'Fuel Flow Correction Factor
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(2) And &H1 Then
                'Fuel Open Time (ms)
                data = SignedIntConversion(x(i), x(i + 1)) / 100.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(2) And &H2 Then
                'Fuel Duty Cycle (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 100.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(2) And &H4 Then
                'Fuel Angle (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(2) And &H8 Then
                'Accel Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(2) And &H10 Then
                'Starting Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(2) And &H20 Then
                'Air Temp Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(2) And &H40 Then
                'Coolant Temp Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(2) And &H80 Then
                'Barometer Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(3) And &H1 Then
                'MAP Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(3) And &H2 Then
                'U1: Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(3) And &H4 Then
                'U2: Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(3) And &H8 Then
                'U3: Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(3) And &H10 Then
                'U4: Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(3) And &H20 Then
                'U5: Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(3) And &H40 Then
                'U6: Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(3) And &H80 Then
                'U7: Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(4) And &H1 Then
                'U8: Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(4) And &H2 Then
                'Ignition Angle (DBTDC)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(4) And &H4 Then
                'Air Temp Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(4) And &H8 Then
                'Coolant Temp Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(4) And &H10 Then
                'Digital Input Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(4) And &H20 Then
                'Digital Input Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(4) And &H40 Then
                'U1: Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(4) And &H80 Then
                'U2: Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(5) And &H1 Then
                'U3: Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(5) And &H2 Then
                'U4: Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(5) And &H4 Then
                'U5: Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(5) And &H8 Then
                'U6: Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(5) And &H10 Then
                'U7: Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(5) And &H20 Then
                'U8: Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(5) And &H40 Then
                'Traction Control Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(5) And &H80 Then
                'Launch Control Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            ' Only the first byte is used for the eight inputs, with bit 0 as input 1; i += 2
            ' skips the second byte of the slot.
            If dataAcquisitionSaveList(6) And &H1 Then
                'Digital Input #1 - 8
                data = x(i)
                For y = 0 To 7
                    ' 2 ^ y is a Double, so CByte turns it into the masks 1, 2, 4 and so on up to
                    ' 128.
                    mask = CByte(2 ^ y)
                    If ((CLng(data) And mask) <> 0) Then
                        lineText = lineText & "1" + ","
                    Else
                        lineText = lineText & "0" + ","
                    End If
                Next

                i += 2
            End If

            If dataAcquisitionSaveList(6) And &H2 Then

                'Analog #1 (volts)
                data = SignedIntConversion(x(i), x(i + 1))
                ' Converted with the range code stored in this file's header for the input, not
                ' with the current setup.
                data = EcuUnitsToUserAnalog(data, CByte(dataAcquisitionAnalogRange(0)))
                lineText = lineText + Format(data, "0.00") + ","

                i += 2
            End If

            If dataAcquisitionSaveList(6) And &H4 Then
                'Analog #2 (volts)
                data = SignedIntConversion(x(i), x(i + 1))
                data = EcuUnitsToUserAnalog(data, CByte(dataAcquisitionAnalogRange(1)))
                lineText = lineText + Format(data, "0.00") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(6) And &H8 Then
                'Analog #3 (volts)
                data = SignedIntConversion(x(i), x(i + 1))
                data = EcuUnitsToUserAnalog(data, CByte(dataAcquisitionAnalogRange(2)))
                lineText = lineText + Format(data, "0.00") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(6) And &H10 Then
                'Analog #4 (volts)
                data = SignedIntConversion(x(i), x(i + 1))
                data = EcuUnitsToUserAnalog(data, CByte(dataAcquisitionAnalogRange(3)))
                lineText = lineText + Format(data, "0.00") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(6) And &H20 Then
                ' With user input 1 enabled, analog 5 is read unsigned in tenths, the offset is
                ' subtracted and the scale applied. Raw 1000 with offset 0 and scale 1 gives
                ' 100.0, or 37.7 after conversion to Celsius.
                If dataAcquisitionUser1Enable > 0 Then
                    data = (((x(i) * 256) + x(i + 1)) / 10 - dataAcquisitionAnalogOffset(4).calValue) * dataAcquisitionAnalogScale(4).calValue
                    If dataAcquisitionTemperatureType = 1 Then
                        data = (data - 32.2) * 5.0 / 9.0
                    End If
                    lineText = lineText + Format(data, "0.0") + ","

                Else
                    data = SignedIntConversion(x(i), x(i + 1))
                    data = EcuUnitsToUserAnalog(data, CByte(dataAcquisitionAnalogRange(4)))
                    lineText = lineText + Format(data, "0.00") + ","

                End If
                i += 2

            End If

            If dataAcquisitionSaveList(6) And &H40 Then
                'Analog #6 (volts)
                data = SignedIntConversion(x(i), x(i + 1))
                data = EcuUnitsToUserAnalog(data, CByte(dataAcquisitionAnalogRange(5)))
                lineText = lineText + Format(data, "0.00") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(6) And &H80 Then
                'Analog #7 (volts)
                If dataAcquisitionUser2enable > 0 Then
                    ' This temperature path uses this channel's own offset and scale entries
                    ' (index 6).
                    data = (((x(i) * 256) + x(i + 1)) / 10 - dataAcquisitionAnalogOffset(6).calValue) * dataAcquisitionAnalogScale(6).calValue
                    If dataAcquisitionTemperatureType = 1 Then
                        data = (data - 32.2) * 5.0 / 9.0
                    End If
                    lineText = lineText + Format(data, "0.0") + ","

                Else
                    data = SignedIntConversion(x(i), x(i + 1))
                    data = EcuUnitsToUserAnalog(data, CByte(dataAcquisitionAnalogRange(6)))
                    lineText = lineText + Format(data, "0.00") + ","

                End If

                i += 2

            End If

            If dataAcquisitionSaveList(7) And &H1 Then
                'Analog #8 (volts)
                data = SignedIntConversion(x(i), x(i + 1))
                data = EcuUnitsToUserAnalog(data, CByte(dataAcquisitionAnalogRange(7)))
                lineText = lineText + Format(data, "0.00") + ","
                i += 2

            End If

            ' Frequency is the signed raw value over 5, times the header's scale: 500 with scale 1
            ' gives 100.0.
            If dataAcquisitionSaveList(7) And &H2 Then
                'Frequency #1 (Hz)
                data = SignedIntConversion(x(i), x(i + 1)) / 5.0 * dataAcquisitionFrequencyScale(0).calValue
                lineText = lineText + Format(data, "0.0") + ","

                i += 2

            End If

            If dataAcquisitionSaveList(7) And &H4 Then
                'Frequency #2 (Hz)
                data = SignedIntConversion(x(i), x(i + 1)) / 5.0 * dataAcquisitionFrequencyScale(1).calValue
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(7) And &H8 Then
                'Frequency #3 (Hz)
                data = SignedIntConversion(x(i), x(i + 1)) / 5.0 * dataAcquisitionFrequencyScale(2).calValue
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(7) And &H10 Then
                'Frequency #4 (Hz)
                data = SignedIntConversion(x(i), x(i + 1)) / 5.0 * dataAcquisitionFrequencyScale(3).calValue
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(7) And &H20 Then
                'Digital Output #1 - 10
                data = x(i)
                For y = 0 To 7
                    mask = CByte(2 ^ y)
                    If ((CLng(data) And mask) <> 0) Then
                        lineText = lineText & "1" + ","
                    Else
                        lineText = lineText & "0" + ","
                    End If
                Next


                ' Outputs 9 and 10 come from bits 0 and 1 of the second byte.
                data = x(i + 1)
                For y = 0 To 1
                    mask = CByte(2 ^ y)
                    If ((CLng(data) And mask) <> 0) Then
                        lineText = lineText & "1" + ","
                    Else
                        lineText = lineText & "0" + ","
                    End If
                Next

                i += 2
            End If

            ' Over-current flags are inverted: a set bit writes 0 and a clear bit writes 1.
            If dataAcquisitionSaveList(7) And &H40 Then
                'Digital Output Over Current #1 - 10
                data = x(i)
                For y = 0 To 7
                    mask = CByte(2 ^ y)
                    If ((CLng(data) And mask) <> 0) Then
                        lineText = lineText & "0" + ","
                    Else
                        lineText = lineText & "1" + ","
                    End If
                Next

                data = x(i + 1)
                For y = 0 To 1
                    mask = CByte(2 ^ y)
                    If ((CLng(data) And mask) <> 0) Then
                        lineText = lineText & "0" + ","
                    Else
                        lineText = lineText & "1" + ","
                    End If
                Next

                i += 2
            End If

            If dataAcquisitionSaveList(7) And &H80 Then
                'Digital Output Current (A)
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(8) And &H1 Then
                'IAC Position
                data = ((x(i) * 256) + x(i + 1)) / 2.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(8) And &H2 Then
                'IAC RPM
                data = (x(i) * 256) + x(i + 1)
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If

            ' Two columns from one slot: the second byte first, as an integer, then the first byte
            ' halved.
            If dataAcquisitionSaveList(8) And &H4 Then
                'IAC State
                lineText = lineText + Format(x(i + 1), "0") + ","

                lineText = lineText + Format(x(i) / 2.0, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(8) And &H8 Then
                'IAC Position Desired
                data = ((x(i) * 256) + x(i + 1)) / 2.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(8) And &H10 Then
                'Injector Over Current #1 - 8
                'Coil Over Current #1 - 8
                data = x(i)
                For y = 0 To 7
                    mask = CByte(2 ^ y)
                    If ((CLng(data) And mask) <> 0) Then
                        lineText = lineText & "1" + ","
                    Else
                        lineText = lineText & "0" + ","
                    End If
                Next

                data = x(i + 1)
                For y = 0 To 7
                    mask = CByte(2 ^ y)
                    If ((CLng(data) And mask) <> 0) Then
                        lineText = lineText & "1" + ","
                    Else
                        lineText = lineText & "0" + ","
                    End If
                Next
                i += 2

            End If

            ' System temperature is linear in the raw value and gives Celsius, changed to
            ' Fahrenheit for type 0. Raw 30000 gives 20.38, printed as 20, or 68.9 in Fahrenheit,
            ' printed as 69.
            If dataAcquisitionSaveList(8) And &H20 Then
                'System Temperature
                data = ((x(i) * 256) + x(i + 1)) * 0.002349 - 50.09
                If dataAcquisitionTemperatureType = 0 Then
                    data = data * 9.0F / 5.0F + 32.2
                End If
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(8) And &H40 Then
                'Sensor Error
                data = (x(i) * 256) + x(i + 1)
                lineText = lineText + Format(data, "0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(8) And &H80 Then
                'Open Time Clip
                'Charge Time Clip
                data = x(i)
                ' Only bit 4 of the first byte and bit 5 of the second byte are reported.
                If (CLng(data) And &H10) <> 0 Then
                    lineText = lineText & "1" + ","
                Else
                    lineText = lineText & "0" + ","
                End If
                data = x(i + 1)
                If (CLng(data) And &H20) <> 0 Then
                    lineText = lineText & "1" + ","
                Else
                    lineText = lineText & "0" + ","
                End If
                i += 2

            End If

            If dataAcquisitionSaveList(9) And &H1 Then
                'Driven Wheel Speed #1 (ft/sec)
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(9) And &H2 Then
                'Driven Wheel Speed #2 (ft/sec)
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(9) And &H4 Then
                ' Avg Driven Wheel Speed (ft/sec)
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(9) And &H8 Then
                'Non Driven Wheel Speed #1 (ft/sec)
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(9) And &H10 Then
                'Non Driven Wheel Speed #2 (ft/sec)
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(9) And &H20 Then
                'Avg Non Driven Wheel Speed (ft/sec)
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(9) And &H40 Then
                'Percent Slip
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(9) And &H80 Then
                'Driven Wheel Speed Rate of Change (ft/sec/sec)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(10) And &H1 Then
                'Traction Control Compenstation - Ignition Cut (%)
                data = SignedIntConversion(x(i), x(i + 1))
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If


            If dataAcquisitionSaveList(10) And &H2 Then
                'Traction Control Desired Percent Slip()
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(10) And &H4 Then
                'Traction Control Desired Wheel Speed Rate of Change()
                data = ((x(i) * 256) + x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            ' Lambda is stored in thousandths, so 950 gives 0.950 before fixLambda applies the AFR
            ' scaling.
            If dataAcquisitionSaveList(10) And &H8 Then
                'Measured Lambda #1
                data = ((x(i) * 256) + x(i + 1)) / 1000.0

                data = fixLambda(data)

                lineText = lineText + Format(data, "F2") + ","
                i += 2

            End If
            If dataAcquisitionSaveList(10) And &H10 Then
                'Measured Lambda #2
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                data = fixLambda(data)

                lineText = lineText + Format(data, "F2") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(10) And &H20 Then
                'Target Lambda
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                data = fixLambda(data)
                lineText = lineText + Format(data, "F2") + ","
                i += 2

            End If
            If dataAcquisitionSaveList(10) And &H40 Then
                'Measured #1-Target (Lambda)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                data = fixLambda(data)

                lineText = lineText + Format(data, "F2") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(10) And &H80 Then
                'Measured #2-Target (Lambda)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                data = fixLambda(data)

                lineText = lineText + Format(data, "F2") + ","
                i += 2
            End If

            ' This status is read low byte first, the reverse of the other fields.
            If dataAcquisitionSaveList(11) And &H1 Then
                'Lambda/AFR Status
                data = x(i) + x(i + 1) * 256
                lineText = lineText + Format(data, "F0") + ","
                i += 2

            End If

            If dataAcquisitionSaveList(11) And &H2 Then

                'Lambda/AFR STF #1
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "F1") + ","
                i += 2

            End If
            If dataAcquisitionSaveList(11) And &H4 Then
                'Lambda/AFR STF #2
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "F1") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(11) And &H8 Then
                'Lambda/AFR LTF
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "F1") + ","
                i += 2

            End If


            ' Each byte is one duty cycle, halved: a byte of 150 prints as 75.0.
            If dataAcquisitionSaveList(11) And &H10 Then
                'PWM Duty Cycle % #1
                'PWM Duty Cycle % #2
                lineText = lineText + Format(x(i) / 2.0, "0.0") + ","
                lineText = lineText + Format(x(i + 1) / 2.0, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(11) And &H20 Then
                'PWM Duty Cycle % #3
                'PWM Duty Cycle % #4
                lineText = lineText + Format(x(i) / 2.0, "0.0") + ","
                lineText = lineText + Format(x(i + 1) / 2.0, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(11) And &H40 Then
                'PWM Duty Cycle % #5
                'PWM Duty Cycle % #6
                lineText = lineText + Format(x(i) / 2.0, "0.0") + ","
                lineText = lineText + Format(x(i + 1) / 2.0, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(11) And &H80 Then
                'PWM Duty Cycle % #7
                'PWM Duty Cycle % #8
                lineText = lineText + Format(x(i) / 2.0, "0.0") + ","
                lineText = lineText + Format(x(i + 1) / 2.0, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(12) And &H1 Then
                'dataExpander #1
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(12) And &H2 Then
                'dataExpander #2
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(12) And &H4 Then
                'dataExpander #3
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(12) And &H8 Then
                'dataExpander #4
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(12) And &H10 Then
                'dataExpander #5
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(12) And &H20 Then
                'dataExpander #6
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(12) And &H40 Then
                'dataExpander #7
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(12) And &H80 Then
                'dataExpander #8
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(13) And &H1 Then
                'dataExpander #9
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(13) And &H2 Then
                'dataExpander #10
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(13) And &H4 Then
                'dataExpander #11
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(13) And &H8 Then
                'dataExpander #12
                data = ((x(i) * 256) + x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            ' These slots write -99.0 without reading their bytes, and i still advances so later
            ' fields stay aligned.
            If dataAcquisitionSaveList(13) And &H10 Then
                'Extra Channel 1
                lineText = lineText + "-99.0,"
                i += 2
            End If
            If dataAcquisitionSaveList(13) And &H20 Then
                'Extra Channel 2
                lineText = lineText + "-99.0,"
                i += 2
            End If
            If dataAcquisitionSaveList(13) And &H40 Then
                'Extra Channel 3
                lineText = lineText + "-99.0,"
                i += 2
            End If
            If dataAcquisitionSaveList(13) And &H80 Then
                'Extra Channel 4
                lineText = lineText + "-99.0,"
                i += 2
            End If
            If dataAcquisitionSaveList(14) And &H1 Then
                'siExtra[0]
                data = SignedIntConversion(x(i), x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(14) And &H2 Then
                'siExtra[1]
                data = SignedIntConversion(x(i), x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(14) And &H4 Then
                'siExtra[2]
                data = SignedIntConversion(x(i), x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(14) And &H8 Then
                'siExtra[3]
                data = SignedIntConversion(x(i), x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(14) And &H10 Then
                'uiExtra[0]
                data = (x(i) * 256 + x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(14) And &H20 Then
                'uiExtra[1]
                data = (x(i) * 256 + x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(14) And &H40 Then
                'uiExtra[2]
                data = (x(i) * 256 + x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(14) And &H80 Then
                'uiExtra[3]
                data = (x(i) * 256 + x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If

            Dim myFormat As String
            ' myFormat is passed ByRef and set again by calPwmCtrlData on each call, so every PWM
            ' value is formatted for its own channel's closed-loop type.
            myFormat = "F0"
            If dataAcquisitionSaveList(15) And &H1 Then
                ' Desired values are signed; the measured values in save-list byte 17 use the
                ' unsigned form with the same scale.
                data = SignedIntConversion(x(i), x(i + 1)) * calPwmCtrlData(0, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(15) And &H2 Then
                data = SignedIntConversion(x(i), x(i + 1)) * calPwmCtrlData(1, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(15) And &H4 Then
                data = SignedIntConversion(x(i), x(i + 1)) * calPwmCtrlData(2, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(15) And &H8 Then
                data = SignedIntConversion(x(i), x(i + 1)) * calPwmCtrlData(3, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(15) And &H10 Then
                data = SignedIntConversion(x(i), x(i + 1)) * calPwmCtrlData(4, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(15) And &H20 Then
                data = SignedIntConversion(x(i), x(i + 1)) * calPwmCtrlData(5, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(15) And &H40 Then
                data = SignedIntConversion(x(i), x(i + 1)) * calPwmCtrlData(6, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(15) And &H80 Then
                data = SignedIntConversion(x(i), x(i + 1)) * calPwmCtrlData(7, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If

            ' Raw volts in thousandths: 2500 gives 2.50.
            If dataAcquisitionSaveList(16) And &H1 Then
                'Analog #1 (volts)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(16) And &H2 Then
                'Analog #2 (volts)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(16) And &H4 Then
                'Analog #3 (volts)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(16) And &H8 Then
                'Analog #4 (volts)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(16) And &H10 Then
                'Analog #5 (volts)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(16) And &H20 Then
                'Analog #6 (volts)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(16) And &H40 Then
                'Analog #7 (volts)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(16) And &H80 Then
                'Analog #8 (volts)
                data = SignedIntConversion(x(i), x(i + 1)) / 1000.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(17) And &H1 Then
                data = ((x(i) * 256) + x(i + 1)) * calPwmCtrlData(0, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If

            If dataAcquisitionSaveList(17) And &H2 Then
                data = ((x(i) * 256) + x(i + 1)) * calPwmCtrlData(1, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If


            If dataAcquisitionSaveList(17) And &H4 Then
                data = ((x(i) * 256) + x(i + 1)) * calPwmCtrlData(2, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(17) And &H8 Then
                data = ((x(i) * 256) + x(i + 1)) * calPwmCtrlData(3, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(17) And &H10 Then
                data = ((x(i) * 256) + x(i + 1)) * calPwmCtrlData(4, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If
            If dataAcquisitionSaveList(17) And &H20 Then
                data = ((x(i) * 256) + x(i + 1)) * calPwmCtrlData(5, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If

            If dataAcquisitionSaveList(17) And &H40 Then
                data = ((x(i) * 256) + x(i + 1)) * calPwmCtrlData(6, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If

            If dataAcquisitionSaveList(17) And &H80 Then
                data = ((x(i) * 256) + x(i + 1)) * calPwmCtrlData(7, myFormat)
                lineText = lineText + Format(data, myFormat) + ","
                i += 2
            End If

            If dataAcquisitionSaveList(18) And &H1 Then
                'Accel Base Comp (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(18) And &H2 Then
                'Accel Time (sec)
                data = SignedIntConversion(x(i), x(i + 1)) / 100.0
                lineText = lineText + Format(data, "0.00") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(18) And &H4 Then
                'Accel Load Comp (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(18) And &H8 Then
                'Accel Temp Comp (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(18) And &H10 Then
                'Accel RPM Comp (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(18) And &H20 Then
                'IAC Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(18) And &H40 Then
                'Crank Error Count
                data = ((x(i) * 256) + x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(18) And &H80 Then
                'Power On Count
                data = ((x(i) * 256) + x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(19) And &H1 Then
                'Cylinder #1 Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(19) And &H2 Then
                'Cylinder #2 Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(19) And &H4 Then
                'Cylinder #3 Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(19) And &H8 Then
                'Cylinder #4 Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(19) And &H10 Then
                'Cylinder #5 Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(19) And &H20 Then
                'Cylinder #6 Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(19) And &H40 Then
                'Cylinder #7 Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(19) And &H80 Then
                'Cylinder #8 Compensation - Fuel (%)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If

            If dataAcquisitionSaveList(20) And &H1 Then
                'Cylinder #1 Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(20) And &H2 Then
                'Cylinder #2 Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(20) And &H4 Then
                'Cylinder #3 Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(20) And &H8 Then
                'Cylinder #4 Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(20) And &H10 Then
                'Cylinder #5 Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(20) And &H20 Then
                'Cylinder #6 Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(20) And &H40 Then
                'Cylinder #7 Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(20) And &H80 Then
                'Cylinder #8 Compensation - Ignition (deg)
                data = SignedIntConversion(x(i), x(i + 1)) / 10.0
                lineText = lineText + Format(data, "0.0") + ","
                i += 2
            End If
            If dataAcquisitionSaveList(21) And &H1 Then
                'Oil Injection (Pulses per Minute)
                data = ((x(i) * 256) + x(i + 1))
                lineText = lineText + Format(data, "0") + ","
                i += 2
            End If
        Else
            ' Erased and boundary records return an empty string, which DecodePage does not write.
            lineText = ""
        End If

        Return lineText

    End Function
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub MyCancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        cancelFlag = True
    End Sub
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function computeChannels() As UInt16
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim mask As Byte
        Dim channelCount As UInt16
        ' Returns bytes per record: 2 for the time field plus 2 per set bit across every byte of
        ' engineData.dataAcqSaveList. Selecting RPM, TPS, MAP and battery voltage gives 2 + 4 * 2
        ' = 10.
        channelCount = 2  'time is 2 bytes

        For x = 0 To UBound(engineData.dataAcqSaveList)
            For y = 0 To 7
                mask = CByte(2 ^ y)
                ' The And result is a Byte and counts as True when it is non-zero.
                If (engineData.dataAcqSaveList(x) And mask) Then
                    channelCount += 2
                End If
            Next
        Next

        Return channelCount

    End Function
    Private Sub ChannelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChannelButton.Click
        '*******************************************************************************************************
        frmDataAcquisitionChannel.ShowDialog(Me)

        ' When the channel list has changed, capacity is recomputed before DataAcqErase runs.
        If dataAcquisitionChannelsChangedFlag Then
            computeFileLength()
            DataAcqErase()
        End If

        ' frmMain is brought to the front after the modal dialog closes.
        frmMain.BringToFront()

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub FileLengthButtonCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If fileLengthButton(8).Checked Then
            ' Both the button being cleared and the one being checked raise this event, and each
            ' time the custom box is enabled only while button 8 is checked.
            fileLengthText.Enabled = True
        Else
            fileLengthText.Enabled = False
        End If
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub FileLengthTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With fileLengthText
            ' Rewrites the box from myValue, so it always shows the stored value in its format.
            .Text = Format(.myValue, .myFormat)
        End With

    End Sub
    Private Function calPwmCtrlData(ByVal i As Integer, ByRef formatStr As String) As Single
        Dim pwmCtrlScale As Single
        Dim user As Integer
        ' Returns the factor that turns a raw PWM control value into the units of its closed-loop
        ' input, and sets formatStr through ByRef. Types that match no case use a factor of 1 with
        ' no decimals.
        pwmCtrlScale = 1
        formatStr = "F0"

        Select Case dataAcquisitionClosedLoopType(i)
            ' Analog types are in thousandths with two decimals. TPS, air temperature and coolant
            ' temperature are in tenths, and MAP in hundredths, all shown with one decimal.
            Case PWM_CLOSED_LOOP_TYPE_ANALOG_1 To PWM_CLOSED_LOOP_TYPE_ANALOG_8
                pwmCtrlScale = 0.001
                formatStr = "F2"

            Case PWM_CLOSED_LOOP_TYPE_TPS
                pwmCtrlScale = 0.1
                formatStr = "F1"

            Case PWM_CLOSED_LOOP_TYPE_MAP
                pwmCtrlScale = 0.01
                formatStr = "F1"

            Case PWM_CLOSED_LOOP_TYPE_AIR
                pwmCtrlScale = 0.1
                formatStr = "F1"

            Case PWM_CLOSED_LOOP_TYPE_WATER
                pwmCtrlScale = 0.1
                formatStr = "F1"

            Case PWM_CLOSED_LOOP_TYPE_USER_1 To PWM_CLOSED_LOOP_TYPE_USER_8
                ' User types map to user inputs 0 to 7 by their offset from USER_1. The factor is
                ' that input's userAnalogRange entry divided by 16384, so a raw 8192 gives half of
                ' the entry.
                user = dataAcquisitionClosedLoopType(i) - PWM_CLOSED_LOOP_TYPE_USER_1
                pwmCtrlScale = userAnalogRange(dataAcquisitionAnalogRange(user)) / 16384
                ' Decimal places fall as the range code rises: codes 0 to 2 use three, 3 to 5 two,
                ' 6 to 8 one, and higher codes none.
                Select Case dataAcquisitionAnalogRange(user)
                    Case 0, 1, 2
                        formatStr = "F3"

                    Case 3, 4, 5
                        formatStr = "F2"

                    Case 6, 7, 8
                        formatStr = "F1"

                    Case Else
                        formatStr = "F0"
                End Select

            Case Else
                pwmCtrlScale = 1
                formatStr = "F0"
        End Select

        calPwmCtrlData = pwmCtrlScale

    End Function

End Class
