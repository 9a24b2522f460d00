' Builds the entire PWM window in code at run time. It creates an Enable check box, a read-only
' summary grid and an info text box on the left, and a tab control on the right with set-point,
' advanced and, when frmGlobal.pwmClosedLoopEnableFlag is set, closed-loop pages. Each control is
' created, added to its parent container, styled, wired to its event handler and then placed, and
' many placements read the Right, Bottom or Width of controls placed earlier, so the order of
' steps carries the layout. Fonts, list contents and the label-to-textbox offset come from
' frmGlobal. Helper routines are called only after the controls they touch exist.
Option Explicit On

Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

    '---------------------------------------------------------------------------------------
    ' The following is the designers place holder.  It is not to be used in the code page
    '---------------------------------------------------------------------------------------
#Region " Add designers placeholder in here"
#End Region
    '----------------------------------------------------------------------------------------
    ' The following is reserved for variable declarations made by the code generator
    '----------------------------------------------------------------------------------------
#Region " Add code generator variables here"
#End Region
#Region " Set up frame"
    ''' <summary>
    ''' Must run before any handler or helper that reads the control fields, because every control
    ''' used here is created inside this method. Moving a block can break later placements, since
    ''' positions are chained from the Bottom and Right of earlier controls.
    ''' </summary>
    Private Sub SetupFrame()
        ' i, j and n are reused as loop counters in every section, and gridXoffset and gridYoffset
        ' are reused as scratch sizes for each grid, so each use holds whatever the most recent
        ' grid section left in them.
        Dim i, j, n, tempInt As Integer
        Dim gridXoffset, gridYoffset As Single
        '-----------------------------------------------------------------------------------------------------------------------
        ' General
        '-----------------------------------------------------------------------------------------------------------------------
        Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        ' Enable
        pwmEnable = New CheckBox
        ' The check box goes straight onto the form, so its Bottom later sets how far down the
        ' summary grid starts.
        Controls.Add(pwmEnable)
        pwmEnable.Text = "Enable"
        pwmEnable.Location = New Point(10, 5)
        AddHandler pwmEnable.CheckedChanged, AddressOf pwmEnableCheckChanged
        ' Tab Control
        pwmTabControl = New TabControl
        Controls.Add(pwmTabControl)
        With pwmTabControl                              ' Set up tab control
            .Appearance = TabAppearance.Normal
            ' The tab headers are drawn by owner code rather than by the system, and Fixed size
            ' mode with ItemSize gives every tab a 100 by 20 header whatever its caption.
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(100, 20)
        End With
        ' Basic Tab
        basictab = New TabPage      ' Control layout for set points
        pwmTabControl.Controls.Add(basictab)
        basicTab.Text = "Set Point"
        ' Advanced Tab
        advancedTab = New TabPage      ' Advanced items
        pwmTabControl.Controls.Add(advancedTab)
        advancedTab.Text = "Advanced"
        ' Closed Loop Tab
        closedLoopTab = New TabPage      ' Closed loop operations
        ' The closed-loop page is always created, because ctrlFrame and all of its children are
        ' parented to it below. Only its insertion into the tab control depends on the flag, so
        ' with the flag off those controls still exist but no tab shows them.
        If frmGlobal.pwmClosedLoopEnableFlag Then
            pwmTabControl.Controls.Add(closedLoopTab)
            closedLoopTab.Text = "Closed Loop"
        End If
        '---------------------------------------------------------------------------------------------------------------------------
        ' Set Up Grid
        '---------------------------------------------------------------------------------------------------------------------------
        dataGrid = New simpleGrid
        Controls.Add(dataGrid)
        ' dataGrid is configured as a fixed 9 by 2 display: no headers, no scroll bars and Enabled
        ' False, so the user can neither select nor edit it.
        With dataGrid
            ' Set grig size and scroll properties
            .RowCount = 9               ' Set up grid
            .ColumnCount = 2
            .RowHeadersVisible = False  ' Have to use another way of displaying row names
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False
            ' Recompute total height and set each row to user defined
            gridYoffset = 0
            ' Each row is fixed at 24 pixels and one pixel is added per row for the grid line, so
            ' the height comes to 9 × (24 + 1) = 225.
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                gridYoffset = gridYoffset + CSng(.Rows(i).Height) + 1
            Next
            ' Recompute total width and set each column to user defined
            .Columns(0).Width = 160
            .Columns(1).Width = 100
            gridXoffset = 0
            ' The width is summed the same way, giving (160 + 1) + (100 + 1) = 262. The grid is
            ' then sized to exactly 262 by 225, which is why no scroll bars are needed.
            For j = 0 To .ColumnCount - 1
                gridXoffset = gridXoffset + CSng(.Columns(j).Width) + 1
            Next
            .ClearSelection()
            ' Set grid size to display fully
            .Size = New Point(CInt(gridXoffset), CInt(gridYoffset))
            ' Set each grid style
            For j = 0 To .ColumnCount - 1
                For i = 0 To .RowCount - 1
                    ' Set Style
                    .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' F0 shows numeric cell values rounded to whole numbers.
                    .Item(j, i).Style.Format = "F0"
                    .Item(j, i).Style.BackColor = Drawing.Color.Blue
                    .Item(j, i).Style.ForeColor = Drawing.Color.White
                    .Item(j, i).Style.Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    ' Fix selected style to show as each column being the same color 
                    .Item(j, i).Style.SelectionBackColor = .Item(j, i).Style.BackColor
                    .Item(j, i).Style.SelectionForeColor = .Item(j, i).Style.ForeColor
                Next
            Next
        End With
        '-----------------------------------------------------------------------------------------------------------------------
        ' Setup Control Frame
        '----------------------------------------------------------------------------------------------------------------------
        ctrlFrame = New MyFrameBox
        ' ctrlFrame lives on the closed-loop page whether or not that page was added to the tab
        ' control.
        closedLoopTab.Controls.Add(ctrlFrame)
        AddHandler ctrlFrame.VisibleChanged, AddressOf ctrlFrameVisibleChanged
        With ctrlFrame
            .Text = ""
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With
        ' enable
        ctrlEnable = New CheckBox
        ctrlFrame.Controls.Add(ctrlEnable)
        With ctrlEnable
            .Text = "Enable Closed Loop Control"
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .AutoSize = True
            AddHandler .CheckedChanged, AddressOf ctrlEnableCheckChanged
        End With
        ' Type of closed loop
        ctrlTypelabel = New Label
        ctrlFrame.Controls.Add(ctrlTypelabel)
        With ctrlTypelabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With
        ctrlTypelabel.Text = "Closed Loop Parameter"
        ctrlType = New MyComboBox
        ctrlFrame.Controls.Add(ctrlType)
        With ctrlType
            .Width = 130
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' updateNames runs after ctrlType exists but before its SelectedIndexChanged handler
            ' is attached. If it changes the selection during setup, ctrlTypeSelectedIndexChanged
            ' is not raised.
            updateNames()
            AddHandler .SelectedIndexChanged, AddressOf ctrlTypeSelectedIndexChanged
        End With
        ' Combo controls
        For i = 0 To UBound(ctrlCombo)
            ctrlCombo(i) = New MyComboBox
            ctrlFrame.Controls.Add(ctrlCombo(i))
            With ctrlCombo(i)
                .Items.Clear()
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Width = 130
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                AddHandler .SelectedIndexChanged, AddressOf ctrlComboSelectedIndexChanged
            End With
            ' Combo labels
            ctrlComboLabel(i) = New Label
            ctrlFrame.Controls.Add(ctrlComboLabel(i))
            With ctrlComboLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
        Next
        ' The first combo box lists the direction choices and the second lists the filter types.
        ' Adding items does not select one, so SelectedIndex stays at -1 until something sets it.
        For tempInt = 0 To UBound(frmGlobal.pwmDirectionArray)
            ctrlCombo(0).Items.Add(frmGlobal.pwmDirectionArray(tempInt))
        Next
        ctrlComboLabel(0).Text = "Increase in PWM Duty Cycle"
        For tempInt = 0 To UBound(frmGlobal.filterTypeArray)
            ctrlCombo(1).Items.Add(frmGlobal.filterTypeArray(tempInt))
        Next
        ctrlComboLabel(1).Text = "Filter"
        ' Text controls
        For i = 0 To UBound(ctrlTextLabel)
            ctrlTextLabel(i) = New Label
            ctrlFrame.Controls.Add(ctrlTextLabel(i))
            With ctrlTextLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
        Next
        ctrlTextLabel(0).Text = "Max PWM (%)"
        ctrlTextLabel(1).Text = "Min PWM (%)"
        ctrlTextLabel(2).Text = "Gain P"
        ctrlTextLabel(3).Text = "Gain I"
        ctrlTextLabel(4).Text = "Gain D"
        For i = 0 To UBound(ctrlText)
            ctrlText(i) = New MyTextBox
            ctrlFrame.Controls.Add(ctrlText(i))
            With ctrlText(i)
                .Width = 130
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                ' Values in these boxes are handled when focus leaves a box rather than on each
                ' keystroke. Tag carries the index that the shared handler uses to tell the boxes
                ' apart.
                AddHandler .LostFocus, AddressOf ctrlTextLostFocus
            End With
        Next
        '--------------------------------------------------------------------------------------------------------------------------
        ' Set labels, boxes and check boxes
        '--------------------------------------------------------------------------------------------------------------------------
        ' First se tup frames
        For i = 0 To 1
            frame(i) = New MyFrameBox
            basicTab.Controls.Add(frame(i))
        Next
        frame(1).Text = "y Axis"
        frame(2) = New MyFrameBox
        basicTab.Controls.Add(frame(2))
        frame(2).Text = "x Axis"
        '--------------------------------------------------------------------------------
        ' (x,y) grid
        '--------------------------------------------------------------------------------
        grid = New MyOtherDataGridView
        frame(0).Controls.Add(grid)
        ' The main grid has 8 rows and 8 columns of 50 pixels. With a default row height of 22,
        ' its size works out to 50 × 8 + 8 = 408 wide and 22 × 8 + 8 = 184 high.
        With grid
            .RowCount = 8
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            ' The row height is read from the grid itself rather than fixed, so the frame sizes
            ' that follow from it track the font's row height.
            gridYoffset = .Rows(0).Height : gridXoffset = CSng(50)
            .Size = New Point(CInt(gridXoffset * 8 + 8), CInt(gridYoffset * 8 + 8))
            For j = 0 To .ColumnCount - 1
                .Columns(j).Width = CInt(gridXoffset)
                For i = 0 To .RowCount - 1
                    .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(j, i).Style.Format = "F0"
                Next
            Next
        End With
        ' Set y data offset 
        xGrid = New MyOtherDataGridView
        frame(1).Controls.Add(xGrid)
        ' xGrid goes into frame(1) as a single column of 8 rows, matching the row count of the
        ' main grid. Its width is set again later from the frame's width.
        With xGrid
            .RowCount = 8
            .ColumnCount = 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            gridYoffset = .Rows(0).Height : gridXoffset = 105
            .Size = New Point(CInt(gridXoffset + 5), CInt(gridYoffset * 8 + 8))
            For j = 0 To .ColumnCount - 1
                .Columns(j).Width = CInt(gridXoffset)
                For i = 0 To .RowCount - 1
                    .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(j, i).Style.Format = "F0"
                Next
            Next
        End With
        ' Set x data offset 
        yGrid = New MyOtherDataGridView
        frame(2).Controls.Add(yGrid)
        ' yGrid goes into frame(2) as a single row of 8 columns of 50 pixels, so its width of 408
        ' matches the main grid's 8 columns.
        With yGrid
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' This value of gridYoffset is still in place when frame(2)'s height is computed
            ' further down.
            gridYoffset = xGrid.Rows(0).Height : gridXoffset = CSng(50)
            .Size = New Point(CInt(gridXoffset * 8 + 8), CInt(gridYoffset + 8))
            For j = 0 To .ColumnCount - 1
                .Columns(j).Width = CInt(gridXoffset)
                For i = 0 To .RowCount - 1
                    .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(j, i).Style.Format = "F0"
                Next
            Next
        End With
        ' Setup locations
        grid.Location = New Point(10, 45)
        xGrid.Location = New Point(10, 45)
        yGrid.Location = New Point(10, 20)
        xGrid.Width = frame(1).Width - 20
        xGrid.columns(0).Width = xGrid.Width - 10
        ' dataGrid starts 5 pixels below the Enable check box.
        dataGrid.Location = New Point(10, pwmEnable.Bottom + 5)
        ctrlFrame.Location = New Point(10, 10)
        ctrlFrame.Width = 680
        ctrlFrame.Height = 300
        ' The tab control fills the client area to the right of dataGrid with a 10-pixel margin.
        ' For a 1000-pixel client width and a 262-wide grid, it sits at x 282 with width 1000 -
        ' 262 - 30 = 708, ending at 990.
        pwmTabControl.Location = New Point(dataGrid.Right + 10, 10)
        pwmTabControl.Height = Me.ClientSize.Height - 20
        pwmTabControl.Width = Me.ClientSize.Width - dataGrid.Width - 30
        frame(1).Location = New Point(10, 10)
        ' frame(0) must be sized before frame(1) copies its height, and frame(1) must be placed
        ' before frame(0) moves to its right. With the 408 by 184 grid at y 45, frame(0) becomes
        ' 433 by 239, frame(1) 200 by 239 at (10, 10), and frame(0) moves to (220, 10).
        frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New Point(200, frame(0).Height)
        frame(0).Location = New Point(frame(1).Right + 10, 10)
        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        ' frame(2) sits under frame(0) at the same width. Its height is the row height left in
        ' gridYoffset plus 70, which leaves room for yGrid and the combo box beneath it.
        frame(2).Size = New Point(frame(0).Width, CInt(gridYoffset + 70))
        '-------------------------------------------------------------------------------
        ' Type combo boxes
        '-------------------------------------------------------------------------------
        For i = 0 To 1
            ' Both type combo boxes are filled from the same list. Tag 0 marks the y-axis box and
            ' Tag 1 the x-axis box for the shared handlers.
            typeCombo(i) = New MyComboBox
            With typeCombo(i)
                .Items.Clear()
                .MyFormatFlag = System.Windows.Forms.TextFormatFlags.HorizontalCenter
                .Tag = i                                        ' Allows us to figure out which was clicked
                For j = 0 To UBound(frmGlobal.pwmTypeArray)
                    .Items.Add(frmGlobal.pwmTypeArray(j))
                Next
            End With
        Next
        ' Both boxes take frame(1)'s width less 20, so 180 for the 200-wide frame.
        typeCombo(0).Width = frame(1).Width - 20
        typeCombo(1).Width = typeCombo(0).Width
        AddHandler typeCombo(0).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
        AddHandler typeCombo(1).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
        AddHandler typeCombo(0).MouseClick, AddressOf typeComboMouseClick
        AddHandler typeCombo(1).MouseClick, AddressOf typeComboMouseClick
        frame(1).Controls.Add(typeCombo(0))
        typeCombo(0).Location = New Point(10, 20)
        frame(2).Controls.Add(typeCombo(1))
        ' The x-axis box is centred in frame(2), 10 pixels below yGrid. For a 433-wide frame and a
        ' 180-wide box, 216.5 - 90 = 126.5, which CInt rounds to even, giving x 126.
        typeCombo(1).Location = New Point(CInt((frame(2).Width / 2) - (typeCombo(1).Width / 2)), yGrid.Top + yGrid.Height + 10)
        '--------------------------------------------------------------------------
        ' Deleate the gotfocus event for when user clicks in a grid
        '-------------------------------------------------------------------------
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler xGrid.GotFocus, AddressOf xgridGotFocus
        AddHandler yGrid.GotFocus, AddressOf ygridGotFocus
        '-----------------------------------------------------------------------------------
        ' Autofill frame
        '-----------------------------------------------------------------------------------
        afFrame = New MyFrameBox
        basicTab.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"
        afFrame.Location = New Point(frame(1).Left, frame(1).Bottom + 10)   ' Locates below y-axis frame
        afFrame.Size = New Point(frame(1).Width, CInt(frame(2).Height))      ' Makes same width as y-frame, same hieght as x-frame
        For i = 0 To 1
            afButton(i) = New Button                                        ' Autofill buttons
            afFrame.Controls.Add(afButton(i))
            afButton(i).AutoSize = True
            afButton(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            afButton(i).Tag = i
            AddHandler afButton(i).Click, AddressOf afbuttonClick
            afText(i) = New MyTextBox                                       ' Autofill text boxes
            afFrame.Controls.Add(afText(i))
            afText(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            afText(i).TextAlign = HorizontalAlignment.Center
            ' Each MyTextBox here is given bounds of -30000 to 30000 through its own properties.
            afText(i).myMaxValue = 30000
            afText(i).myMinValue = -30000
            afLabel(i) = New Label                                         ' Autofill labels
            afFrame.Controls.Add(afLabel(i))
            afLabel(i).AutoSize = True
            afLabel(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Next
        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        ' aft buttons
        afButton(0).Text = "y Axis"
        afButton(1).Text = "x Axis"
        afButton(0).Width = 40
        afButton(1).Width = 40
        ' txt boxes
        afText(0).Width = 65
        afText(1).Width = 65
        ' The default fill range runs from 100.0 at Max down to 0.0 at Min.
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"
        ' Set locations
        afLabel(0).Location = New Point(10, 15)
        afLabel(1).Location = New Point(10, 40)
        afButton(0).Location = New Point(10, 60)
        afButton(1).Location = New Point(afButton(0).Right + 10, 60)
        ' Raising each text box by LabelToTextBoxOffset lines its text up with the label to its
        ' left, at a common x of 60.
        afText(0).Location = New Point(60, 15 - frmGlobal.LabelToTextBoxOffset)
        afText(1).Location = New Point(60, 40 - frmGlobal.LabelToTextBoxOffset)
        ' Set locations for Closed loop control frame
        ' Control frame
        ctrlEnable.Location = New Point(10, 15)
        ctrlTypelabel.Location = New Point(10, ctrlEnable.Bottom + 10)              ' Show type
        ctrlType.Location = New Point(ctrlTypelabel.Right + 50, ctrlTypelabel.Top - frmGlobal.LabelToTextBoxOffset)
        ctrlComboLabel(0).Location = New Point(10, ctrlTypelabel.Bottom + 15)       ' Show combo label 0 / 1
        ctrlComboLabel(1).Location = New Point(ctrlComboLabel(0).Left, ctrlComboLabel(0).Bottom + 15)
        ctrlCombo(0).Location = New Point(ctrlType.Left, ctrlComboLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
        ctrlCombo(1).Location = New Point(ctrlType.Left, ctrlComboLabel(1).Top - frmGlobal.LabelToTextBoxOffset)
        ctrlTextLabel(0).Location = New Point(10, ctrlComboLabel(1).Bottom + 15)     ' Show text labels
        ' Each text label sits 15 pixels below the previous one, starting under the second combo
        ' label.
        For i = 1 To UBound(ctrlTextLabel)
            ctrlTextLabel(i).Location = New Point(10, ctrlTextLabel(i - 1).Bottom + 15)
        Next
        For i = 0 To UBound(ctrlText)
            ctrlText(i).Location = New Point(ctrlType.Left, ctrlTextLabel(i).Top - frmGlobal.LabelToTextBoxOffset)
        Next
        ' Set limts for closed loop controls
        setupCtrlLimtis()
        ' Set name for the text lables
        setupLables()
        '-------------------------------------------------------------------------
        ' Set up data display window
        '-------------------------------------------------------------------------
        infoText = New TextBox
        Controls.Add(infoText)
        ' The info box is read-only and skipped by Tab. It sits 10 pixels under dataGrid, matches
        ' its width, and stretches to 10 pixels above the bottom of the client area, since height
        ' = client height - dataGrid.Bottom - 20.
        With infoText
            .Multiline = True
            .ScrollBars = ScrollBars.Vertical
            .ReadOnly = True                            ' Display only
            .TabStop = False
            .Location = New Point(10, dataGrid.Bottom + 10)
            .Width = dataGrid.Width
            .Height = Me.ClientSize.Height - dataGrid.Bottom - 20
        End With
        ' The info text is filled as soon as its box exists.
        upDataInfoText()
        '-------------------------------------------------------------------------
        ' Setup advanced frame 
        '-------------------------------------------------------------------------
        advancedInfo = New Label
        advancedTab.Controls.Add(advancedInfo)
        With advancedInfo
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Some PWM outputs require arm/start conditions. (i.e. Nitrous Control)" & vbCrLf
            .Location = New Point(10, 20)
        End With
        For i = 0 To UBound(advancedLabel)
            advancedLabel(i) = New Label
            advancedTab.Controls.Add(advancedLabel(i))
            With advancedLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
        Next
        advancedLabel(0).Text = "Arm Condition"
        ' Each condition label is chained 20 pixels below the one before it, starting under the
        ' AutoSize info label.
        advancedLabel(0).Location = New Point(10, advancedInfo.Bottom + 20)
        advancedLabel(1).Text = "Start Condition"
        advancedLabel(1).Location = New Point(10, advancedLabel(0).Bottom + 20)
        For i = 0 To UBound(advancedChannel)
            advancedChannel(i) = New MyComboBox
            advancedTab.Controls.Add(advancedChannel(i))
            With advancedChannel(i)
                .Tag = i
                .Items.Clear()
                .MyFormatFlag = System.Windows.Forms.TextFormatFlags.HorizontalCenter
                .Width = 200
                For j = 0 To UBound(frmGlobal.pwmArmStartTypeArray)
                    .Items.Add(frmGlobal.pwmArmStartTypeArray(j))
                Next
                AddHandler .SelectedIndexChanged, AddressOf advancedChannelSelectedIndexChanged
            End With
        Next
        ' Both channel boxes take their x from the first label's right edge, so they share one
        ' column whatever width the second label has.
        advancedChannel(0).Location = New Point(advancedLabel(0).Right + 20, advancedLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
        advancedChannel(1).Location = New Point(advancedLabel(0).Right + 20, advancedLabel(1).Top - frmGlobal.LabelToTextBoxOffset)

        ' The condition boxes start empty and are lined up to the right of the channel box with
        ' the same index. That index use means advancedCondition cannot be longer than
        ' advancedChannel, and advancedText likewise cannot be longer than advancedCondition.
        For i = 0 To UBound(advancedCondition)
            advancedCondition(i) = New MyComboBox
            advancedTab.Controls.Add(advancedCondition(i))
            With advancedCondition(i)
                .Tag = i
                .Items.Clear()
                .MyFormatFlag = System.Windows.Forms.TextFormatFlags.HorizontalCenter
                .Width = 100
                .Location = New Point(advancedChannel(i).Right + 20, advancedChannel(i).Top)
                AddHandler .SelectedIndexChanged, AddressOf advancedConditionSelectedIndexChanged
            End With
        Next
        For i = 0 To UBound(advancedText)
            advancedText(i) = New MyTextBox
            advancedTab.Controls.Add(advancedText(i))
            With advancedText(i)
                .Tag = i
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                .Width = 100
                ' Each value box sits to the right of its condition box and is limited to -30000
                ' to 30000.
                .Location = New Point(advancedCondition(i).Right + 20, advancedCondition(i).Top)
                .myMaxValue = 30000
                .myMinValue = -30000
                AddHandler .LostFocus, AddressOf advancedTextLostFocus
            End With
        Next
        advancedDisableLabel = New Label
        advancedTab.Controls.Add(advancedDisableLabel)
        With advancedDisableLabel
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Disable PWM Value"
            ' This label keeps the default Label size because AutoSize is not set, so the box
            ' beside it is placed from that default Right.
            .Location = New Point(10, advancedCondition(1).Bottom + 20)
        End With
        advancedDisableText = New MyTextBox
        advancedTab.Controls.Add(advancedDisableText)
        ' The disable value is limited to 0 to 100 and formatted with one decimal.
        With advancedDisableText
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F1"
            .Width = 100
            .TextAlign = HorizontalAlignment.Center
            .Location = New Point(advancedDisableLabel.Right + 20, advancedCondition(1).Bottom + 20 - frmGlobal.LabelToTextBoxOffset)
            AddHandler .LostFocus, AddressOf advancedDisabletextLostFocus
        End With
        '-------------------------------------------------------------------------
        ' Setup Frame for feed forward
        '-------------------------------------------------------------------------
        ffFrame = New MyFrameBox
        ' The feed-forward frame is nested inside ctrlFrame, so it appears only on the closed-loop
        ' page. myFrame and myGrid are parallel arrays, and each grid's Tag gives its index to the
        ' shared focus and edit handlers.
        ctrlFrame.Controls.Add(ffFrame)
        ffFrame.Text = "Feed Forward"
        For i = 0 To UBound(myFrame)
            myFrame(i) = New MyFrameBox
            ffFrame.Controls.Add(myFrame(i))
            myGrid(i) = New MyOtherDataGridView
            myFrame(i).Controls.Add(myGrid(i))
            With myGrid(i)
                .Tag = i
                .Location = New Point(10, 20)
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
                ' These row and column counts are replaced in the next loop, which gives each grid
                ' its final shape.
                .RowCount = 1
                .ColumnCount = 8
                .Visible = True
            End With
        Next
        myFrame(0).Text = "PWM Dyty Cycle (%) "
        '.....................................................
        For n = 0 To UBound(myGrid)
            ' Each feed-forward grid ends up as 1 row by 4 columns of 60 pixels, sized 60 × 4 + 4
            ' = 244 wide by the row height plus 4.
            With myGrid(n)
                .RowCount = 1
                .ColumnCount = 4
                .RowHeadersVisible = False
                .ColumnHeadersVisible = False
                .Visible = True
                .ScrollBars = ScrollBars.None
                gridYoffset = xGrid.Rows(0).Height : gridXoffset = 60
                .Size = New Point(CInt(gridXoffset * 4 + 4), CInt(gridYoffset + 4))
                For j = 0 To .ColumnCount - 1
                    .Columns(j).Width = CInt(gridXoffset)
                    For i = 0 To .RowCount - 1
                        .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(j, i).Style.Format = "F0"
                    Next
                Next
            End With
        Next
        ' With a 22-pixel row, each grid is 244 by 26, each frame 264 by 61, and the feed-forward
        ' frame 284 wide by 61 × 2 + 150 = 272 high.
        For i = 0 To UBound(myFrame)
            myFrame(i).Size = New Point(myGrid(i).Width + 20, myGrid(i).Height + 35)
        Next
        ffFrame.Size = New Point(myFrame(0).Width + 20, myFrame(0).Height * 2 + 60 + 90)
        ' The feed-forward frame starts 20 pixels right of the first combo box and level with the
        ' closed-loop Enable check box.
        ffFrame.Location = New Point(ctrlCombo(0).Right + 20, ctrlEnable.Top)
        myFrame(0).Location = New Point(10, 20)
        myFrame(1).Location = New Point(myFrame(0).Left, myFrame(0).Bottom + 20)
        '------------------------------------------------------------------------
        '---------------------------------------------------------------------------------
        ' AutoFill -  feed foward
        '---------------------------------------------------------------------------------
        afFrame1 = New MyFrameBox
        ffFrame.Controls.Add(afFrame1)
        afFrame1.Text = "Auto Fill"
        ' A second auto-fill group sits below the second feed-forward frame. It borrows its size
        ' from frame(1) and frame(2), which are already sized at this point.
        afFrame1.Location = New Point(myFrame(1).Left, myFrame(1).Bottom + 10)	' Locates below second feed forward frame
        afFrame1.Size = New Point(frame(1).Width, CInt(frame(2).Height))      ' Makes same width as y-frame, same hieght as x-frame
        For i = 0 To 1
            afButton1(i) = New Button                                        ' Autofill buttons
            afFrame1.Controls.Add(afButton1(i))
            afButton1(i).AutoSize = True
            afButton1(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            afButton1(i).Tag = i
            AddHandler afButton1(i).Click, AddressOf afbutton1Click
            afText1(i) = New MyTextBox                                       ' Autofill text boxes
            afFrame1.Controls.Add(afText1(i))
            afText1(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            afText1(i).TextAlign = HorizontalAlignment.Center
            afText1(i).myMaxValue = 30000
            afText1(i).myMinValue = -30000
            afLabel1(i) = New Label                                         ' Autofill labels
            afFrame1.Controls.Add(afLabel1(i))
            afLabel1(i).AutoSize = True
            afLabel1(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Next
        afLabel1(0).Text = "Max"
        afLabel1(1).Text = "Min"
        ' aft buttons
        afButton1(0).Text = "Go"
        afButton1(1).Text = "x Axis"
        afButton1(0).Width = 40
        afButton1(1).Width = 40
        ' txt boxes
        afText1(0).Width = 65
        afText1(1).Width = 65
        ' Default auto fill values 
        afText1(0).Text = "5.0"
        afText1(1).Text = "0.0"

        ' Set locations
        afLabel1(0).Location = New Point(10, 15)
        afLabel1(1).Location = New Point(10, 40)
        afButton1(0).Location = New Point(10, 60)
        afButton1(1).Location = New Point(afButton(0).Right + 10, 60)
        afText1(0).Location = New Point(60, 15 - frmGlobal.LabelToTextBoxOffset)
        afText1(1).Location = New Point(60, 40 - frmGlobal.LabelToTextBoxOffset)
        ' turn off secone autofill button - single axis
        afButton1(1).Visible = False
        '----------------------------------------------------------------------------------
        ' Enable / disable based on feed foward selection
        '----------------------------------------------------------------------------------
        setupEnables()
        '-------------------------------------------------------------------------
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()


    End Sub
#End Region

End Class
