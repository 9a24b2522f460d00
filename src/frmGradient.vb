' Provides a settings dialog in two modes, chosen by the constructor argument. One mode sets a
' colour gradient based on table magnitude. The other sets a tracer that is a solid colour,
' coloured by lambda/AFR, or Drive-2-Tune. The constructor builds every control in code with
' setupFlag set. Load then fills and places the controls from the public myGradient and clears the
' flag, so handlers only start writing values back after that. OnPaint draws five evenly spaced
' colour stops as a vertical bar. The Drive-2-Tune button reads .csv data into rawData and
' averages it into the quateTra cell arrays.
Imports System.ComponentModel
Imports System.IO

Public Class frmGradient

    ''' <summary>
    ''' Holds one parsed .csv file: data is indexed (column, row), name holds the nonblank header
    ''' fields in the same column order, and points is the index of the last stored row, so -1 means
    ''' no rows were kept.
    ''' </summary>
    Private Structure rawDataType
        Dim fileName As String
        Dim fileNameNoPath As String
        Dim name() As String
        Dim data(,) As Single
        Dim points As Long
    End Structure
    Private rawData As rawDataType

    ''' <summary>
    ''' While True, the handlers, setupEnables and OnPaint do nothing, so controls can be filled
    ''' from code without their events writing half-loaded values back into myGradient.
    ''' </summary>
    Private setupFlag As Boolean

    Public myGradient As myGradientStruct
    ''' <summary>
    ''' Five colour stops, 0 to 4; only their value fields are set here, and OnPaint reads their rgb
    ''' fields for the bar.
    ''' </summary>
    Public myGradientColor(4) As myGradientColorStruct
    Private myLabel(1) As Label
    Private myFrame As MyFrameBox

    Private configlabel(3) As Label
    Private configText(3) As MyTextBox
    Private myRadioButton(2) As RadioButton
    Private myIndex As Byte
    Private enableCheckBox As CheckBox
    Private readFileButton As Button
    Private colorButton As Button
    Private label1 As Label

    ''' <summary>
    ''' Values for myIndex: 0 shows the gradient controls and 1 shows the tracer controls.
    ''' </summary>
    Private Const MY_INDEX_GRADIENT As Integer = 0
    Private Const MY_INDEX_TRACER As Integer = 1

    ''' <summary>
    ''' Indices into myRadioButton; these differ from the TRACER_TYPE_ values that are stored in
    ''' myGradient.tracerType.
    ''' </summary>
    Private Const TRACER_REAL_TIME As Integer = 0
    Private Const TRACER_AFR As Integer = 1
    Private Const TRACER_DRIVE_2_TUNE As Integer = 2

    Private numAvgLabel As Label
    Private numAvgText As MyTextBox

    ''' <summary>
    ''' The order matters: loadData sets Checked and Text while setupFlag is still True, so their
    ''' events are ignored. setupEnables only acts once the flag is cleared.
    ''' </summary>
    Private Sub frmGradient_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        loadData()
        setupFlag = False
        setupEnables()

    End Sub

    Public Sub New(ByVal myType As Byte)

        Dim mylabelIndex As Integer
        Dim configLabelIndex As Integer
        Dim myRadioButtonIndex As Integer

        ' myIndex must be set before the size choice at the end of this constructor and before
        ' Load, because both branch on it.
        myIndex = myType

        ' Raised before any control exists, so events fired while building and loading the form
        ' are ignored until Load clears the flag.
        setupFlag = True

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        For mylabelIndex = 0 To UBound(myLabel)
            myLabel(mylabelIndex) = New Label
            Me.Controls.Add(myLabel(mylabelIndex))
            With myLabel(mylabelIndex)
                .AutoSize = True
            End With
        Next

        For configLabelIndex = 0 To UBound(configlabel)
            configlabel(configLabelIndex) = New Label
            Me.Controls.Add(configlabel(configLabelIndex))
            With configlabel(configLabelIndex)
                .AutoSize = True
            End With
            ' Each magnitude or lambda box recomputes the colour stops when it loses focus,
            ' through configTextLostFocus.
            configText(configLabelIndex) = New MyTextBox
            Me.Controls.Add(configText(configLabelIndex))
            With configText(configLabelIndex)
                .Width = 50
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F2"
                .Tag = configLabelIndex
                AddHandler .LostFocus, AddressOf configTextLostFocus
            End With
        Next

        For myRadioButtonIndex = 0 To UBound(myRadioButton)
            myRadioButton(myRadioButtonIndex) = New RadioButton
            Me.Controls.Add(myRadioButton(myRadioButtonIndex))
            With myRadioButton(myRadioButtonIndex)
                .AutoSize = True
                AddHandler .CheckedChanged, AddressOf myRadioButtonCheckedChanged
            End With
        Next

        enableCheckBox = New CheckBox
        Me.Controls.Add(enableCheckBox)
        With enableCheckBox
            .Text = "Enable Tracer"
        End With

        ' The frame holds the Drive-2-Tune controls, so setupEnables can enable or disable them
        ' all at once through the frame.
        myFrame = New MyFrameBox
        Me.Controls.Add(myFrame)
        myFrame.Text = "Drive-2-Tune"
        colorButton = New Button
        Me.Controls.Add(colorButton)

        AddHandler colorButton.Click, AddressOf colorButtonClick

        readFileButton = New Button
        myFrame.Controls.Add(readFileButton)
        AddHandler readFileButton.Click, AddressOf readFileButton_Click
        label1 = New Label
        myFrame.Controls.Add(label1)

        numAvgLabel = New Label
        myFrame.Controls.Add(numAvgLabel)
        numAvgText = New MyTextBox
        myFrame.Controls.Add(numAvgText)
        With numAvgText
            AddHandler .LostFocus, AddressOf numAvgTextLostFocus
        End With

        ' The client size is fixed here, before Load, because loadData places okButton and sizes
        ' myFrame from ClientSize. For example, in tracer mode the frame ends up 420 - 110 = 310
        ' wide.
        If myIndex = MY_INDEX_GRADIENT Then
            Me.ClientSize = New Point(370, 220)
        Else
            Me.ClientSize = New Point(420, 420)
        End If

    End Sub

    ''' <summary>
    ''' Reads the box as a number, stores it as the minimum average count, and rewrites the text in
    ''' the box's own format so what is shown matches what was stored.
    ''' </summary>
    Private Sub numAvgTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newValue As Single
        If setupFlag = False Then
            newValue = numAvgText.SingleValue
            myGradient.numAverages = newValue
            numAvgText.Text = Format(myGradient.numAverages, numAvgText.myFormat)
        End If
    End Sub

    ''' <summary>
    ''' Runs for both the button being unchecked and the one being checked, so it tests every button
    ''' rather than the sender. tracerType is updated at once, so the next repaint can hide or show
    ''' the gradient bar before OK is pressed.
    ''' </summary>
    Private Sub myRadioButtonCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If myIndex = MY_INDEX_TRACER Then
                If myRadioButton(TRACER_REAL_TIME).Checked = True Then
                    myGradient.tracerType = TRACER_TYPE_REAL_TIME
                End If
                If myRadioButton(TRACER_AFR).Checked = True Then
                    myGradient.tracerType = TRACER_TYPE_AFR
                End If
                If myRadioButton(TRACER_DRIVE_2_TUNE).Checked = True Then
                    myGradient.tracerType = TRACER_TYPE_DRIVE_2_TUNE
                End If
            End If
            setupEnables()
        End If
    End Sub

    ''' <summary>
    ''' Runs once from Load while setupFlag is True. It shows the controls for one mode and hides
    ''' the rest, lays them out top to bottom, seeds the colour stops, and finally selects the saved
    ''' tracer type and enable state.
    ''' </summary>
    Private Sub loadData()
        Dim myRadioButtonIndex As Integer
        Dim labelVisible As Boolean

        myLabel(0).Text = "Current Table Max " & myGradient.gridMax.ToString(myGradient.format)
        myLabel(1).Text = "Current Table Min " & myGradient.gridMin.ToString(myGradient.format)
        myLabel(0).Location = New Point(100, 10)
        myLabel(1).Location = New Point(100, myLabel(0).Bottom + 10)

        configlabel(0).Text = "Magnitude where the gradient is blue"
        configlabel(1).Text = "Magnitude where the gradient is red"
        configlabel(2).Text = "Lambda/AFR value where the gradient is blue"
        configlabel(3).Text = "Lambda/AFR value where the gradient is red"

        configText(0).Text = Format(myGradient.minValue, myGradient.format)
        configText(1).Text = Format(myGradient.maxValue, myGradient.format)
        configText(2).Text = Format(myGradient.minLambdaValue, myGradient.format)
        configText(3).Text = Format(myGradient.maxLambdaValue, myGradient.format)

        ' labelVisible is True only for gradient mode. Magnitude controls follow it, and the
        ' tracer, lambda and Drive-2-Tune controls follow its inverse.
        If myIndex = MY_INDEX_GRADIENT Then
            labelVisible = True
            Text = "Setup Gradient based on Table Magnitude"
        Else
            labelVisible = False
            Text = "Setup Tracer"
        End If
        myLabel(0).Visible = labelVisible
        myLabel(1).Visible = labelVisible
        configlabel(0).Visible = labelVisible
        configText(0).Visible = labelVisible
        configlabel(1).Visible = labelVisible
        configText(1).Visible = labelVisible

        configlabel(2).Visible = Not labelVisible
        configText(2).Visible = Not labelVisible
        configlabel(3).Visible = Not labelVisible
        configText(3).Visible = Not labelVisible
        label1.Visible = Not labelVisible
        readFileButton.Visible = Not labelVisible
        enableCheckBox.Visible = Not labelVisible
        colorButton.Visible = Not labelVisible
        For myRadioButtonIndex = 0 To UBound(myRadioButton)
            myRadioButton(myRadioButtonIndex).Visible = Not labelVisible
        Next
        myFrame.Visible = Not labelVisible

        ' Positions are chained from the Bottom of the control above, so each control must have
        ' its text set before the one below it is placed.
        configText(0).Location = New Point(100, myLabel(1).Bottom + 20)
        configText(1).Location = New Point(100, configText(0).Bottom + 10)
        configlabel(0).Location = New Point(configText(0).Right + 10, configText(0).Top + 2)
        configlabel(1).Location = New Point(configText(0).Right + 10, configText(1).Top + 2)

        myRadioButton(TRACER_REAL_TIME).Text = "Solid color tracer"
        myRadioButton(TRACER_AFR).Text = "Color based on lambda/AFR value of the cell"
        myRadioButton(TRACER_DRIVE_2_TUNE).Text = "Drive-2-Tune"
        enableCheckBox.Location = New Point(100, 10)
        myRadioButton(TRACER_REAL_TIME).Location = New Point(100, enableCheckBox.Bottom + 10)
        myRadioButton(TRACER_AFR).Location = New Point(100, myRadioButton(TRACER_REAL_TIME).Bottom + 10)
        myRadioButton(TRACER_DRIVE_2_TUNE).Location = New Point(100, myRadioButton(TRACER_AFR).Bottom + 10)
        colorButton.BackColor = myGradient.tracerColor
        colorButton.Location = New Point(myRadioButton(TRACER_REAL_TIME).Right + 10, myRadioButton(TRACER_REAL_TIME).Top)

        ' The lambda boxes sit under the last radio button. In gradient mode these controls are
        ' hidden, so they take no visible space.
        configText(2).Location = New Point(100, myRadioButton(TRACER_DRIVE_2_TUNE).Bottom + 20)
        configText(3).Location = New Point(100, configText(2).Bottom + 10)
        configlabel(2).Location = New Point(configText(2).Right + 10, configText(2).Top + 2)
        configlabel(3).Location = New Point(configText(3).Right + 10, configText(3).Top + 2)

        ' Centres OK horizontally 10 pixels above the bottom edge. This relies on ClientSize
        ' already being set in the constructor.
        okButton.Location = New Point((Me.ClientSize.Width - okButton.Width) / 2, Me.ClientSize.Height - okButton.Height - 10)
        myFrame.Location = New Point(100, configlabel(3).Bottom + 20)
        myFrame.Size = New Size(Me.ClientSize.Width - 110, 170)
        label1.AutoSize = True
        label1.Text = "In order to read lambda/AFR from a .csv file the file" & vbCrLf & _
        "must include at a minimum lambda/AFR,target lambda/AFR," & vbCrLf & "lambda/AFR STF, rpm and load." & vbCrLf & _
        vbCrLf & "The engine configuration must be exaclty the same" & vbCrLf & "as when the data was stored."
        label1.Location = New Point(10, 20)
        readFileButton.AutoSize = True
        readFileButton.Text = "Read lambda/AFR data from .csv file"
        With numAvgLabel
            .AutoSize = True
            .Text = "Minimum number of lambda/AFR averages:"
        End With


        ' Allows 1 to 60000 as whole numbers. The starting value comes from
        ' myGradient.numAverages.
        With numAvgText
            .TextAlign = HorizontalAlignment.Center
            .Width = 50
            .myFormat = "F0"
            .myMinValue = 1
            .myMaxValue = 60000
            .myValue = myGradient.numAverages
            .Text = Format(.myValue, .myFormat)

        End With
        numAvgLabel.Location = New Point(10, label1.Bottom + 10)
        ' Raises the box by LabelToTextBoxOffset so its text lines up with the label's text.
        numAvgText.Location = New Point(numAvgLabel.Right + 10, numAvgLabel.Top - LabelToTextBoxOffset)
        readFileButton.Location = New Point((myFrame.Width - readFileButton.Width) / 2, numAvgLabel.Bottom + 10)

        ' Must come after the config boxes are filled, because the stops are parsed from their
        ' text.
        setupGradientColors()

        ' Setting Checked here raises CheckedChanged, which is ignored because setupFlag is still
        ' True. In gradient mode no radio button is checked.
        If myIndex = MY_INDEX_TRACER Then
            Select Case myGradient.tracerType
                Case TRACER_TYPE_REAL_TIME
                    myRadioButton(TRACER_REAL_TIME).Checked = True
                Case TRACER_TYPE_AFR
                    myRadioButton(TRACER_AFR).Checked = True
                Case TRACER_TYPE_DRIVE_2_TUNE
                    myRadioButton(TRACER_DRIVE_2_TUNE).Checked = True
            End Select
            If myGradient.tracerEnable = True Then
                enableCheckBox.Checked = True
            Else
                enableCheckBox.Checked = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' With the solid colour button checked, the lambda range is disabled and the colour button is
    ''' enabled. Any other choice, including none checked in gradient mode, does the opposite. The
    ''' Drive-2-Tune frame is enabled only when its button is checked.
    ''' </summary>
    Private Sub setupEnables()
        Dim enabledFlag As Boolean
        If setupFlag = False Then
            If myRadioButton(0).Checked = True Then
                enabledFlag = False
            Else
                enabledFlag = True
            End If
            configText(2).Enabled = enabledFlag
            configText(3).Enabled = enabledFlag
            configlabel(2).Enabled = enabledFlag
            configlabel(3).Enabled = enabledFlag

            colorButton.Enabled = Not enabledFlag

            If myRadioButton(2).Checked = True Then
                myFrame.Enabled = True
            Else
                myFrame.Enabled = False
            End If
            ' Repaints so the gradient bar appears or disappears with the new tracer type.
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Takes the two end values from the boxes for the current mode and fills the three middle
    ''' stops at equal steps. For example, 0.8 and 1.2 give a step of 0.1, so the stops are 0.8,
    ''' 0.9, 1.0, 1.1 and 1.2.
    ''' </summary>
    Private Sub setupGradientColors()
        Dim myIncrement As Single
        If myIndex = MY_INDEX_GRADIENT Then
            myGradientColor(0).value = configText(0).Text
            ' Stop 0 is the blue end and stop 4 the red end, following the label texts.
            myGradientColor(4).value = configText(1).Text
        Else
            myGradientColor(0).value = configText(2).Text
            myGradientColor(4).value = configText(3).Text
        End If
        ' If the two ends are swapped, the step is negative and the stops simply run downward.
        myIncrement = (myGradientColor(4).value - myGradientColor(0).value) / 4
        myGradientColor(1).value = myGradientColor(0).value + myIncrement
        myGradientColor(2).value = myGradientColor(0).value + myIncrement * 2
        myGradientColor(3).value = myGradientColor(0).value + myIncrement * 3
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Recomputes and repaints the stops after a range box is edited. Before Load finishes this
    ''' does nothing.
    ''' </summary>
    Private Sub configTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            setupGradientColors()
        End If

    End Sub

    ''' <summary>
    ''' The text of all four boxes is written back whichever mode is shown. tracerType only changes
    ''' when a radio button is checked, so in gradient mode it keeps its old value.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okButton.Click
        myGradient.minValue = configText(0).Text
        myGradient.maxValue = configText(1).Text
        myGradient.minLambdaValue = configText(2).Text
        myGradient.maxLambdaValue = configText(3).Text
        If myRadioButton(0).Checked = True Then
            myGradient.tracerType = TRACER_TYPE_REAL_TIME
        End If
        If myRadioButton(1).Checked = True Then
            myGradient.tracerType = TRACER_TYPE_AFR
        End If
        If myRadioButton(2).Checked = True Then
            myGradient.tracerType = TRACER_TYPE_DRIVE_2_TUNE
        End If
        If enableCheckBox.Checked = True Then
            myGradient.tracerEnable = True
        Else
            myGradient.tracerEnable = False
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Draws the bar only after setup is done, and skips it in tracer mode when tracerType is 0.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If setupFlag = False Then
            Dim myGradientBrush As Drawing2D.LinearGradientBrush
            Dim myPen As Pen
            Dim str As String
            Dim stringSize As SizeF
            Dim topMargin As Single
            Dim xWidth, i As Integer
            Dim doPaint As Boolean
            myGradientBrush = New Drawing2D.LinearGradientBrush(New Point(0, 10), New Point(200, 10), myGradientColor(4).rgb, myGradientColor(3).rgb)
            myPen = New Pen(myGradientBrush)
            doPaint = True
            If myIndex = MY_INDEX_TRACER Then
                If myGradient.tracerType = 0 Then
                    doPaint = False
                End If
            End If
            If doPaint = True Then
                ' Splits the height, less a 10-pixel margin at top and bottom, into four segments.
                ' For example, a client height of 220 gives segments of 50 pixels, from y = 10 to
                ' y = 210.
                topMargin = (Me.ClientSize.Height - 20) / 4
                xWidth = 35
                For i = 0 To 3
                    ' The previous brush is disposed before each new one, so only the last brush
                    ' is left for the dispose after the loop.
                    myGradientBrush.Dispose()
                    ' Blends stop i into stop i+1 over one segment height. Rectangle i starts at
                    ' an exact multiple of topMargin plus 10, so the tiled brush lines up with
                    ' each rectangle.
                    myGradientBrush = New Drawing2D.LinearGradientBrush(New Point(10, 10), New Point(10, 10 + topMargin), myGradientColor(i).rgb, myGradientColor(i + 1).rgb)
                    e.Graphics.FillRectangle(myGradientBrush, 10, topMargin * i + 10, xWidth, topMargin)

                    str = Format(myGradientColor(i).value, myGradient.format)
                    stringSize = e.Graphics.MeasureString(str, Me.Font)
                    ' Puts each stop's value beside the top of its segment. The last stop gets its
                    ' own label below, near the bottom of the bar.
                    e.Graphics.DrawString(str, Me.Font, Brushes.Black, xWidth + stringSize.Width / 2, topMargin * i + stringSize.Height / 2 + 1)
                Next
                str = Format(myGradientColor(4).value, myGradient.format)
                stringSize = e.Graphics.MeasureString(str, Me.Font)
                e.Graphics.DrawString(str, Me.Font, Brushes.Black, xWidth + stringSize.Width / 2, topMargin * 4 - 1)
            End If
            myPen.Dispose()
            myGradientBrush.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Lets the user pick several files. Each one is read in turn into the shared rawData, so only
    ''' the last file's data remains. The result is that last file's validity, and False if the
    ''' dialog is cancelled.
    ''' </summary>
    Private Function OpenFile() As Boolean
        Dim fileIndex As Integer
        Dim CommonDialog1Open As New OpenFileDialog()
        Dim fileName As String
        Dim validFileFlag As Boolean = False
        CommonDialog1Open.InitialDirectory = directoryForCsv

        CommonDialog1Open.Title = "File to Overlay"
        CommonDialog1Open.Filter = "Text Files (*.csv)|*.csv|All Files (*.*)|*.*"
        CommonDialog1Open.Multiselect = True

        If CommonDialog1Open.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            fileIndex = 0
            For Each fileName In CommonDialog1Open.FileNames
                ' Remembers the folder so the next dialog opens in the same place.
                directoryForCsv = Path.GetDirectoryName(fileName)
                ' SafeFileNames runs in step with FileNames, so fileIndex gives the name without
                ' its path for the same file.
                validFileFlag = ReadDataFromFile(fileName, CommonDialog1Open.SafeFileNames(fileIndex))
                fileIndex = fileIndex + 1
                If validFileFlag = False Then
                    MsgBox("File Error! " & fileName, MsgBoxStyle.Critical, msgBoxTitle)
                End If
            Next
        End If
        OpenFile = validFileFlag
    End Function
    ''' <summary>
    ''' Reads the whole file and splits it into rows. Row 0 is the header, which gives the column
    ''' names. Every later row with exactly as many fields as the header is stored in rawData.
    ''' Returns True if at least one such row was kept.
    ''' </summary>
    Public Function ReadDataFromFile(ByVal FileName As String, ByVal FileNameNoPath As String) As Boolean
        Dim numSeconds As Integer
        Dim startRow, rowIndex, colIndex, i As Long
        Dim numRows, numColumns, lastField As Integer
        Dim validData As Boolean
        Dim allDataString() As String
        Dim CSVstring() As String
        Dim firstRowstring() As String
        Dim arrayOfIndicies() As Integer

        Me.Cursor = Cursors.WaitCursor
        numSeconds = 0

        Try
            Dim sr As New System.IO.StreamReader(FileName)
            Try
                ' Rows are split only on carriage return, so any line feed stays at the start of
                ' the next row.
                allDataString = sr.ReadToEnd.Split(ControlChars.Cr)
            Finally
                If (Not (sr Is Nothing)) Then
                    CType(sr, IDisposable).Dispose()
                End If
            End Try

        Catch ex As Exception
            ' A file that cannot be read becomes a single empty row, so there are no data rows and
            ' the function returns False.
            ReDim allDataString(0)
            allDataString(0) = ""
            MsgBox(ex.Message, MsgBoxStyle.Critical, msgBoxTitle)
        End Try

        startRow = 1
        ' This is the index of the last data row counted from the first data row, because row 0 is
        ' the header.
        numRows = (UBound(allDataString) - startRow)
        firstRowstring = Split(allDataString(0), ",")
        ' Starts at -1 so that it ends as the upper bound, not the count, of nonblank header
        ' fields.
        numColumns = -1
        lastField = UBound(firstRowstring)
        For i = 0 To lastField
            If Trim(firstRowstring(i)) <> "" Then
                numColumns = numColumns + 1
            End If
        Next i

        validData = False
        ReDim rawData.data(numColumns, numRows)
        ReDim rawData.name(numColumns)
        ReDim arrayOfIndicies(numColumns)

        ' arrayOfIndicies maps each stored column to its position in the raw row, so blank header
        ' fields are skipped. For example, header "RPM,,Load" gives name(0)="RPM" at field 0 and
        ' name(1)="Load" at field 2.
        colIndex = 0
        For i = 0 To UBound(firstRowstring)
            If Trim(firstRowstring(i)) <> "" Then
                rawData.name(colIndex) = firstRowstring(i)
                arrayOfIndicies(colIndex) = i
                colIndex = colIndex + 1
            End If
        Next i

        rawData.points = -1

        For rowIndex = 0 To numRows
            CSVstring = Split(allDataString(rowIndex + startRow), ",")
            firstRowstring = Split(allDataString(rowIndex + startRow), ",")
            ' Rows with a different field count, such as a trailing empty row, are dropped without
            ' moving the row counter.
            If UBound(CSVstring) = lastField Then
                For colIndex = 0 To numColumns
                    Try
                        ' Writes to the next free row, points + 1, which is only committed after
                        ' all columns are filled. A field that does not convert is stored as 0.
                        rawData.data(colIndex, rawData.points + 1) = CSVstring(arrayOfIndicies(colIndex))
                    Catch
                        rawData.data(colIndex, rawData.points + 1) = 0
                    End Try
                Next colIndex
                rawData.points = rawData.points + 1
                rawData.fileName = FileName
                rawData.fileNameNoPath = FileNameNoPath
                validData = True
            End If
        Next rowIndex
        Me.Cursor = Cursors.Default
        ' numColumns is 0 when the header has exactly one nonblank field.
        If numColumns = 0 Then
            MsgBox("File: " & FileName & " Contains no usable data!", MsgBoxStyle.Information, msgBoxTitle)
        End If

        ReadDataFromFile = validData
    End Function

    ''' <summary>
    ''' Shows the colour chooser starting from the current tracer colour. The new colour is kept
    ''' only if the dialog returns OK with a different colour, and the button's background then
    ''' shows it.
    ''' </summary>
    Private Sub colorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myColorChooser As New ColorChooser1
        Dim myColor As Color
        myColorChooser.Color = myGradient.tracerColor
        If myColorChooser.ShowDialog = DialogResult.OK Then
            myColor = myColorChooser.Color
        Else
            myColor = myGradient.tracerColor
        End If
        myColorChooser.Dispose()
        If myColor <> myGradient.tracerColor Then
            myGradient.tracerColor = myColor
            colorButton.BackColor = myColor
        End If
    End Sub

    ''' <summary>
    ''' Loads a .csv file and finds the required columns by their exact header text. It copies those
    ''' columns into per-sample arrays and sums each sample into the cells around it. The cell sums
    ''' are then turned into averages, and the fuel grid is asked to reload.
    ''' </summary>
    Private Sub readFileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim arraySize As Integer
        Dim a, b, i, j, k As Integer
        Dim lamL, lamH As Integer
        Dim rpmArray(), loadArray(), lambdaArray(), targetLambdaArray(), stfArray() As Single
        ' Every index starts at -1 as the marker for a column not found. If two headers match, the
        ' later column wins.
        Dim lambdaIndex As Integer = -1
        Dim mapIndex As Integer = -1
        Dim tpsIndex As Integer = -1
        Dim lambdaMeasuredIndex As Integer = -1
        Dim maffactorIndex As Integer = -1
        Dim stfIndex As Integer = -1
        Dim lambdaTargetIndex As Integer = -1
        Dim validFile As Boolean
        Dim msg As String = ""
        validFile = OpenFile()
        If validFile = True Then
            For i = 0 To UBound(rawData.name)
                Debug.Print(CStr(i) & " " & rawData.name(i))
                msg = msg & CStr(i) & " " & rawData.name(i) & vbCrLf
                Select Case rawData.name(i)
                    ' The RPM column index is kept in lambdaIndex.
                    Case "RPM"
                        lambdaIndex = i
                    Case "MAP (kPa)"
                        mapIndex = i
                    Case "MAP (psi)"
                        mapIndex = i
                    Case "TPS (%)"
                        tpsIndex = i
                    Case "Measured Lambda #1"
                        lambdaMeasuredIndex = i
                    Case "Measured AFR #1"
                        lambdaMeasuredIndex = i
                    Case "MAF Load (gram/rev)"
                        maffactorIndex = i
                    Case "Lambda/AFR STF #1 (%)"
                        stfIndex = i
                    Case "Target Lambda"
                        lambdaTargetIndex = i
                    Case "Target AFR"
                        lambdaTargetIndex = i

                End Select
            Next
            msg = msg & vbCrLf
            msg = msg & "RPM " & CStr(lambdaIndex) & vbCrLf
            msg = msg & "TPS " & CStr(tpsIndex) & vbCrLf
            msg = msg & "MAP " & CStr(mapIndex) & vbCrLf
            msg = msg & "Lambda " & CStr(lambdaMeasuredIndex) & vbCrLf
            msg = msg & "MAF " & CStr(maffactorIndex) & vbCrLf
            msg = msg & "STF " & CStr(stfIndex) & vbCrLf
            validFile = False

            ' Each required column must have been found at some field index. An index of -1
            ' counts as missing.
            If lambdaIndex >= 0 And lambdaMeasuredIndex >= 0 And stfIndex >= 0 And lambdaTargetIndex >= 0 Then

                ' Only the load column for the engine's configured load type is required. An
                ' unknown load type leaves validFile False.
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        If tpsIndex >= 0 Then validFile = True
                    Case LOAD_TYPE_MAP
                        If mapIndex >= 0 Then validFile = True
                    Case LOAD_TYPE_MAF
                        If maffactorIndex >= 0 Then validFile = True
                End Select
            End If
            If validFile = True Then
                ' points is the last row index, so the arrays below have points + 1 samples.
                arraySize = CInt(rawData.points)
                ReDim rpmArray(arraySize), loadArray(arraySize), lambdaArray(arraySize), targetLambdaArray(arraySize), stfArray(arraySize)
                For i = 0 To arraySize
                    rpmArray(i) = rawData.data(lambdaIndex, i)
                    Select Case engineData.loadType
                        Case LOAD_TYPE_TPS
                            ' Load values are scaled before they are compared with
                            ' arrayData.loadArray: TPS by 10, MAP and MAF by 100.
                            loadArray(i) = rawData.data(tpsIndex, i) * 10
                        Case LOAD_TYPE_MAP
                            loadArray(i) = rawData.data(mapIndex, i) * 100
                        Case LOAD_TYPE_MAF
                            loadArray(i) = rawData.data(maffactorIndex, i) * 100
                    End Select
                    lambdaArray(i) = rawData.data(lambdaMeasuredIndex, i)
                    stfArray(i) = rawData.data(stfIndex, i)
                    targetLambdaArray(i) = rawData.data(lambdaTargetIndex, i)
                Next i

                ' Clears the sums for every cell before accumulating. The bounds of
                ' quateTra.lambdaArray are used for the Total, Counts and Factor arrays too, so
                ' all four must have the same dimensions.
                For a = 0 To UBound(quateTra.lambdaArray, 1)
                    For b = 0 To UBound(quateTra.lambdaArray, 2)
                        quateTra.lambdaArrayTotal(a, b) = 0
                        quateTra.lambdaArrayCounts(a, b) = 0
                        quateTra.lambdaArrayFactor(a, b) = 0
                    Next b
                Next a

                ' For each sample, the two rpm breakpoints and two load breakpoints around it are
                ' found, and the sample is added to all four cells.
                For i = 0 To arraySize
                    'find the rpm index j data point i lies 
                    lamL = 0
                    lamH = 0
                    ' Keeps the last breakpoint that the sample exceeds. With breakpoints 500,
                    ' 1000 and 1500, a sample of 1200 gives lamL 1 and lamH 2. A sample of 400 or
                    ' less gives 0 and 0.
                    For j = 0 To UBound(arrayData.rpmArray)
                        If rpmArray(i) > arrayData.rpmArray(j) Then
                            lamL = j
                            lamH = j + 1
                        End If
                    Next j
                    'make sure the upper point does not go above the max rpm
                    If lamH > UBound(arrayData.rpmArray) Then lamH = UBound(arrayData.rpmArray)
                    'find the load index k data point i lies 
                    a = 0
                    b = 0
                    For j = 0 To UBound(arrayData.loadArray)
                        If loadArray(i) > arrayData.loadArray(j) Then
                            a = j
                            b = j + 1
                        End If
                    Next j
                    'make sure the upper point does not go over the upper load
                    If b > UBound(arrayData.loadArray) Then b = UBound(arrayData.loadArray)
                    ' Load rows are stored in reverse order. With a load upper bound of 15,
                    ' breakpoint index 3 becomes row 12, so row 0 is the highest load.
                    a = UBound(arrayData.loadArray) - a
                    b = UBound(arrayData.loadArray) - b
                    computeSum(lamL, a, lambdaArray(i), targetLambdaArray(i), stfArray(i))
                    computeSum(lamH, a, lambdaArray(i), targetLambdaArray(i), stfArray(i))
                    computeSum(lamL, b, lambdaArray(i), targetLambdaArray(i), stfArray(i))
                    computeSum(lamH, b, lambdaArray(i), targetLambdaArray(i), stfArray(i))
                Next

                ' Cells with no samples are set to -1 in both arrays. All other cells become the
                ' mean lambda and the mean correction factor.
                For j = 0 To UBound(quateTra.lambdaArray, 1)
                    For k = 0 To UBound(quateTra.lambdaArray, 2)
                        If quateTra.lambdaArrayCounts(j, k) = 0 Then
                            quateTra.lambdaArray(j, k) = -1
                            quateTra.lambdaArrayFactor(j, k) = -1
                        Else
                            quateTra.lambdaArray(j, k) = quateTra.lambdaArrayTotal(j, k) / quateTra.lambdaArrayCounts(j, k)
                            quateTra.lambdaArrayFactor(j, k) = quateTra.lambdaArrayFactor(j, k) / quateTra.lambdaArrayCounts(j, k)
                        End If
                    Next k
                Next j

                ' The fuel grid reloads only after every cell has been averaged.
                frmMain.frmFuelGrid.LoadData()
            Else
                frmMain.myMsgBox("The csv file must contain rpm, load, lambda, target lambda and lambda stf ", myMsgBoxType.Ok)
            End If
        Else
            frmMain.myMsgBox("Invalid File", myMsgBoxType.Ok)
        End If
    End Sub

    ''' <summary>
    ''' Adds one sample to one cell: its lambda goes into the total, its count goes up by one, and
    ''' its correction factor is added. The factor is 1 plus the relative lambda error plus the trim
    ''' above 100. For example, 0.88 against a target of 0.80 with an stf of 105 gives 1 + 0.1 +
    ''' 0.05 = 1.15.
    ''' </summary>
    Private Sub computeSum(ByVal rpmIndex As Integer, ByVal loadIndex As Integer, ByVal lam As Single, ByVal lamDes As Single, ByVal stf As Single)
        quateTra.lambdaArrayTotal(rpmIndex, loadIndex) = quateTra.lambdaArrayTotal(rpmIndex, loadIndex) + lam
        quateTra.lambdaArrayCounts(rpmIndex, loadIndex) = quateTra.lambdaArrayCounts(rpmIndex, loadIndex) + 1
        Dim lamFactor As Single = 1 + (lam - lamDes) / lamDes + (stf - 100.0) / 100

        quateTra.lambdaArrayFactor(rpmIndex, loadIndex) = quateTra.lambdaArrayFactor(rpmIndex, loadIndex) + lamFactor
    End Sub

End Class
