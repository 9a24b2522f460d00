''' <summary>
''' Shows a read-only grid of user analog and frequency readings as label/value column pairs, with
''' two readings stacked in each pair on rows 0 and 1. SetupWindow restores the saved placement from
''' frmGlobal.saveWindow slot 33. It then runs SetupDataGrid to build and colour the 14x2 grid,
''' UpdateDataGrid to fill it from frmGlobal.engineData and frmGlobal.realTimeData and hide unused
''' columns, and DataGridMove to stretch the grid and split its width among the visible columns. The
''' form's events keep that shared saveWindow entry and frmGlobal.windowWithFocus current, and
''' SetupDataGrid must run before UpdateDataGrid, which writes into the cells it creates.
''' </summary>
Public Class frmDataUser
    Private windowNumber As Integer
    Private overCurrrentFlag As Boolean
    Private overCurrentFlag1 As Boolean

    ''' <summary>
    ''' Configures a fixed, non-editable grid with no headers, scrollbars or user resizing, so the
    ''' layout code alone decides column widths; the font is set on the form and the grid inherits
    ''' it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        With dataGrid
            .ShowEditingIcon = False
            .ShowRowErrors = False
            .ShowCellToolTips = False
            .ShowCellErrors = False

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False

            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .EnableHeadersVisualStyles = False

            .AutoSize = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

            .MultiSelect = False

            Me.Font = New Font("Arial", CSng(frmGlobal.fontSize9), FontStyle.Regular)

            .ColumnHeadersVisible = False
            .RowHeadersVisible = False

            .ShowCellToolTips = True
            .ScrollBars = ScrollBars.None

            .ReadOnly = True
        End With

        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        windowNumber = 33        ' user data
    End Sub

    ''' <summary>
    ''' Records this window as focused using the same number 33 that indexes its saveWindow slot;
    ''' Deactivate resets it to 0.
    ''' </summary>
    Private Sub frmData_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 33
    End Sub

    Private Sub frmData_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the window as not open, so a close made by the program leaves it
        ' flagged to reopen.
        If e.CloseReason = CloseReason.UserClosing Then
            ' if the user is closing save flag
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        ' The window state is saved for every close reason, so a minimized or maximized state is
        ' restored next time.
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' With the override flag set, the close is cancelled and the form is only hidden, keeping
        ' this instance alive for later SetupWindow calls.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Marks the slot open, restores placement, shows the form, then builds, fills and sizes the
    ''' grid in that order.
    ''' </summary>
    Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True

        ' Bounds are applied while the state is Normal so they become the restore bounds before
        ' the saved state is applied.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        Me.Visible = True

        SetupDataGrid()
        UpdateDataGrid()
        DataGridMove()
    End Sub

    ''' <summary>
    ''' Bounds are saved only in Normal state, so a minimized or maximized form does not overwrite
    ''' its restore size.
    ''' </summary>
    Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub


    Private Sub frmData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dataGrid.ClearSelection()
    End Sub


    Private Sub frmData_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        DataGridMove()
    End Sub


    ''' <summary>
    ''' Makes the grid fill the client area and gives each visible column an equal integer share of
    ''' its width; for example, 700 pixels over 12 visible columns gives 58 each, with the 4-pixel
    ''' remainder left unused.
    ''' </summary>
    Sub DataGridMove()
        Dim i As Integer
        Dim x As Integer
        Dim j As Integer
        Dim columnWidth As Integer

        With dataGrid
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Point(Me.ClientSize.Width, Me.ClientSize.Height)

            ' always wide enough to display text
            j = 0
            ' Counts visible columns; UpdateDataGrid keeps them contiguous from column 0, so the
            ' first j columns are the visible ones.
            For i = 0 To .ColumnCount - 1
                If .Columns(i).Visible = True Then
                    j = j + 1
                End If
            Next
            ' With no visible columns there is nothing to size, and this also avoids dividing by
            ' zero.
            If j = 0 Then
                Exit Sub
            End If

            ' calculate size of column
            columnWidth = (.Width) \ j
            For x = 0 To j - 1
                .Columns(x).Width = columnWidth
            Next

        End With
    End Sub

    Private Sub frmData_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Creates 14 columns and 2 rows and styles every cell; it must run before UpdateDataGrid,
    ''' which writes into these cells.
    ''' </summary>
    Private Sub SetupDataGrid()
        Dim j As Integer
        Dim k As Integer
        Dim i As Integer
        Dim x As Integer
        Dim columnWidth As Integer

        With dataGrid
            .ColumnCount = 14
            .RowCount = 2

            ' make columns not sortable
            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            ' column names are center justified
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Row names are right justified
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' set colors of cells
            For j = 0 To .ColumnCount - 1 Step 2
                ' Walks the even label columns and their odd value partners together, so the loop
                ' steps by 2 and never passes column 13.
                For i = 0 To .RowCount - 1

                    ' columns with even numbers have the title 
                    .Item(j, i).Style.ForeColor = frmGlobal.foreColorLabel
                    .Item(j, i).Style.BackColor = frmGlobal.backColorLabel

                    ' columns with odd numbers have the data
                    .Item(j + 1, i).Style.ForeColor = frmGlobal.foreColorData
                    .Item(j + 1, i).Style.BackColor = frmGlobal.backColorData
                Next
            Next

            ' Selection colours copy the normal colours, so a selected cell looks the same as the
            ' others; this loop must follow the colour loop to copy the final values.
            For x = 0 To .ColumnCount - 1
                For i = 0 To .RowCount - 1
                    .Item(x, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(x, i).Style.SelectionBackColor = .Item(x, i).Style.BackColor
                    .Item(x, i).Style.SelectionForeColor = .Item(x, i).Style.ForeColor
                    .Item(x, i).ReadOnly = True
                Next
            Next
        End With

    End Sub


    ''' <summary>
    ''' Refills the grid on each call: every value is blanked and then rewritten, while the cell
    ''' styles from SetupDataGrid stay in place.
    ''' </summary>
    Sub UpdateDataGrid()
        Dim flag As Byte
        Dim columnIndex As Integer
        Dim setFlag As Integer
        Dim columnWidth As Integer
        Dim i As Integer
        Dim tempString As String

        ' A systemTempType of 0 means Fahrenheit and any other value means Celsius; the suffix is
        ' appended to temperature readings only.
        If frmGlobal.engineData.systemTempType = 0 Then
            tempString = " " & frmGlobal.myDegChar & "F"
        Else
            tempString = " " & frmGlobal.myDegChar & "C"
        End If

        ' setFlag toggles between rows 0 and 1, and columnIndex moves 2 columns on each return to
        ' row 0. Starting at 1 and -2, channel 0 lands at row 0, column 0; channel 1 at row 1,
        ' column 0; channel 2 at row 0, column 2. The 8 analogs fill columns 0 to 7.
        setFlag = 1
        columnIndex = -2

        With dataGrid
            .SuspendLayout()

            ' erase all data but not text
            For row As Integer = 0 To .RowCount - 1
                For col As Integer = 0 To .ColumnCount - 1
                    .Item(col, row).Value = ""
                Next
            Next

            ' analogs
            For i = 0 To 7
                ' calculate flag from bit pos
                flag = CByte(2 ^ i)

                ' set flag, alternate between measured and calculated
                If setFlag = 0 Then
                    setFlag = 1
                Else
                    setFlag = 0
                    columnIndex = columnIndex + 2
                End If

                ' The label goes in the even column and the reading in the odd column to its
                ' right.
                .Item(columnIndex, setFlag).Value = frmGlobal.engineData.analogChannelName(i).nameString


                Select Case i
                    ' Channel 4 shows a plain analog value when user temperature 1 is disabled, a
                    ' blank when its sensor type is 0, and otherwise a whole-number temperature
                    ' with the unit suffix.
                    Case 4
                        If frmGlobal.engineData.user1TempEnable = 0 Then
                            .Item(columnIndex + 1, setFlag).Value = frmGlobal.realTimeData.userAnalog(i).userValue.ToString("F2")
                        ElseIf frmGlobal.engineData.user1TempSensorType = 0 Then
                            .Item(columnIndex + 1, setFlag).Value = ""
                        Else
                            .Item(columnIndex + 1, setFlag).Value = frmGlobal.realTimeData.user1Temp.cal.ToString("F0") & tempString
                        End If

                    ' Channel 6 follows the same three cases using user temperature 2.
                    Case 6
                        If frmGlobal.engineData.user2TempEnable = 0 Then
                            .Item(columnIndex + 1, setFlag).Value = frmGlobal.realTimeData.userAnalog(i).userValue.ToString("F2")
                        ElseIf frmGlobal.engineData.user2TempSensorType = 0 Then
                            .Item(columnIndex + 1, setFlag).Value = ""
                        Else
                            .Item(columnIndex + 1, setFlag).Value = frmGlobal.realTimeData.user2Temp.cal.ToString("F0") & tempString
                        End If
                    Case Else
                        .Item(columnIndex + 1, setFlag).Value = frmGlobal.realTimeData.userAnalog(i).userValue.ToString("F2")
                End Select

                .Columns(columnIndex).Visible = True
                .Columns(columnIndex + 1).Visible = True
            Next

            ' frequency
            For i = 0 To 3
                ' The bit mask for channel i is 2 to the power i, so channel 2 tests bit value 4
                ' in frequencyChannelEnable.
                flag = CByte(2 ^ i)
                ' Only inputs set to frequency type take a slot, so the frequency pairs continue
                ' the same row and column sequence from column 8 with no gaps.
                If (frmGlobal.engineData.digitalInputType(i) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY) Then
                    If (setFlag = 0) Then
                        setFlag = 1
                    Else
                        setFlag = 0
                        columnIndex = columnIndex + 2
                    End If

                    ' An enabled channel shows its configured name and user value; otherwise a
                    ' generic numbered label shows the cal value, for example "Freq # 3" for i =
                    ' 2.
                    If (frmGlobal.engineData.frequencyChannelEnable And flag) Then
                        .Item(columnIndex, setFlag).Value = frmGlobal.engineData.frequencyChannelName(i).nameString
                        .Item(columnIndex + 1, setFlag).Value = frmGlobal.realTimeData.digitalInputFrequency(i).userValue.ToString("F1")
                    Else
                        .Item(columnIndex, setFlag).Value = "Freq # " & i + 1
                        .Item(columnIndex + 1, setFlag).Value = frmGlobal.realTimeData.digitalInputFrequency(i).cal.ToString("F1")
                    End If

                    .Columns(columnIndex).Visible = True
                    .Columns(columnIndex + 1).Visible = True
                End If
            Next


            ' Shows the columns up to the last used value column and hides the rest, which keeps
            ' the visible columns contiguous from 0 for the width code below.
            For i = 0 To columnIndex + 1
                .Columns(i).Visible = True
            Next

            For i = columnIndex + 2 To .ColumnCount - 1
                .Columns(i).Visible = False
            Next

            ' The message label appears only if columnIndex is still -2, that is, if no pair was
            ' filled.
            If columnIndex < 0 Then
                Label1.Visible = True
                Label1.Text = "No User Data to display!"
            Else
                Label1.Visible = False
            End If

            ' always wide enough to display text
            Dim j As Integer
            Dim k As Integer
            j = 0
            ' Same equal-width split as DataGridMove, repeated here because the set of visible
            ' columns may have just changed.
            For i = 0 To .ColumnCount - 1
                If .Columns(i).Visible = True Then
                    j = j + 1
                End If
            Next i

            If j <> 0 Then
                ' calculate size of column
                columnWidth = .Width \ j
                For i = 0 To j - 1
                    .Columns(i).Width = columnWidth
                Next i
            End If

            ' Layout was suspended so the many cell and column changes are laid out once here.
            .ResumeLayout()
        End With

    End Sub

End Class
