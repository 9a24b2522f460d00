' Subclassed WinForms controls that set the look and keyboard behavior used for table editing.
' MyComboBox draws its own items and stops the mouse wheel and arrow keys from changing the
' selection while its list is closed. The two grid classes share one editing setup: a numeric-only
' key filter on the editing text box, an Escape flag cleared at each edit start, Enter rewritten
' as Ctrl+Enter, and header cells painted by hand. Header text comes from arrayData or from the
' type and unit codes. Other classes host a check box or button on a tool strip, draw a group box
' frame in a chosen color, and clamp numeric text when focus leaves a box.
Imports System.Windows.Forms.DataGridView
Imports System.Windows.Forms.ComboBox

'MODIFIED COMBOBOX
Public Class MyComboBox
    Inherits ComboBox
    ''' <summary>
    ''' Flags passed to TextRenderer each time an item is drawn; MyFormatFlag sets them and the next
    ''' repaint uses them.
    ''' </summary>
    Private _myFormatFlag As TextFormatFlags
    ''' <summary>
    ''' Index saved when a wheel turn starts on the closed box, so OnSelectedIndexChanged can
    ''' restore it.
    ''' </summary>
    Private _selectedIndex As Integer = 0
    ''' <summary>
    ''' True from a wheel turn on the closed box until the next selection change; opening the list
    ''' also clears it.
    ''' </summary>
    Private _onMouseWheel As Boolean = False
    ''' <summary>
    ''' True only while the list is open; the wheel and arrow keys then work as usual.
    ''' </summary>
    Private _dropDownFlag As Boolean = False
    Private Sub MyComboBox_DropDown(sender As Object, e As System.EventArgs) Handles MyBase.DropDown
        _dropDownFlag = True
        _onMouseWheel = False
    End Sub
    Private Sub MyComboBox_DropDownClosed(sender As Object, e As System.EventArgs) Handles MyBase.DropDownClosed
        _dropDownFlag = False
    End Sub
    ''' <summary>
    ''' With the list closed, a wheel turn would step the selection, so the current index is
    ''' recorded first. Example: at index 2 a wheel turn down makes the base select 3, then
    ''' OnSelectedIndexChanged sees the flag and sets 2 back.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(e As System.Windows.Forms.MouseEventArgs)
        If _dropDownFlag = False Then
            _onMouseWheel = True
            _selectedIndex = Me.SelectedIndex
        Else
            _onMouseWheel = False
        End If
        ' The base still runs, so wheel handlers are still raised.
        MyBase.OnMouseWheel(e)
    End Sub
    ''' <summary>
    ''' Trace for a wheel move from 2 to 3: setting SelectedIndex to 2 re-enters this method, which
    ''' finds the index equal to the saved one, clears the flag and raises the event. Control then
    ''' returns here and the base raises the event again, so listeners get SelectedIndexChanged
    ''' twice, and both times the index reads 2.
    ''' </summary>
    Protected Overrides Sub OnSelectedIndexChanged(e As System.EventArgs)
        If _onMouseWheel = True Then
            If Me.SelectedIndex <> _selectedIndex Then
                Me.SelectedIndex = _selectedIndex
            End If
            _onMouseWheel = False
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub

    ''' <summary>
    ''' While the list is closed, each arrow key is swallowed and a Tab is posted in its place, so
    ''' arrows move focus to the next control instead of changing the item. With the list open,
    ''' arrows browse the list.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)
        If _dropDownFlag = False Then
            If e.KeyValue = Keys.Down Or e.KeyValue = Keys.Up Or _
                e.KeyValue = Keys.Left Or e.KeyValue = Keys.Right Then
                e.Handled = True
                ' SendKeys.Send queues the Tab to the active application, so focus moves after
                ' this handler returns.
                SendKeys.Send("{TAB}")
            Else
                MyBase.OnKeyDown(e)
            End If
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    ''' <summary>
    ''' OwnerDrawFixed makes DrawItem fire so MyDrawItem paints every item; DropDownList limits the
    ''' text to list items.
    ''' </summary>
    Public Sub New()
        Me.DrawMode = DrawMode.OwnerDrawFixed
        _myFormatFlag = TextFormatFlags.Default
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        Me.Items.Clear()
    End Sub
    ''' <summary>
    ''' An index of -1 arrives when there is no item to draw, such as an empty selection. An empty
    ''' string is drawn then, so Items is never read at -1.
    ''' </summary>
    Private Sub MyDrawItem(sender As Object, e As DrawItemEventArgs) Handles MyBase.DrawItem
        Dim myItem As String
        e.DrawBackground()
        myItem = ""
        If e.Index >= 0 Then
            myItem = Me.Items(e.Index).ToString
        End If
        ' The stored flags set the alignment; TextFormatFlags.Default puts the text at the top
        ' left of the bounds.
        TextRenderer.DrawText(e.Graphics, myItem, e.Font, e.Bounds, e.ForeColor, _myFormatFlag)
        e.DrawFocusRectangle()
    End Sub
    Public Property MyFormatFlag() As TextFormatFlags
        Get
            Return _myFormatFlag
        End Get
        Set(value As TextFormatFlags)
            _myFormatFlag = value
        End Set
    End Property
End Class

Public Class MyDataGridView
    Inherits DataGridView
    ''' <summary>
    ''' Set when Escape is pressed and cleared when an edit starts; through myEscKeyPressedFlag,
    ''' callers can tell whether Escape was pressed during the last edit.
    ''' </summary>
    Dim _myEscKeyPressedFlag As Boolean
    Public Property myEscKeyPressedFlag() As Boolean
        Get
            Return _myEscKeyPressedFlag
        End Get
        Set(value As Boolean)
            _myEscKeyPressedFlag = value
        End Set
    End Property

    ''' <summary>
    ''' The grid starts hidden, so the owning form must show it. Editing starts on a keystroke or
    ''' F2, and users cannot add, delete or resize rows or columns.
    ''' </summary>
    Public Sub New()
        Me.Visible = False
        Me.EditMode = Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.ShowEditingIcon = False
        Me.ShowRowErrors = False
        Me.ShowCellToolTips = False
        Me.ShowCellErrors = False
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToResizeColumns = False
        Me.AllowUserToResizeRows = False
        Me.ColumnHeadersHeightSizeMode = Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RowHeadersWidthSizeMode = Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.ColumnHeadersBorderStyle = Windows.Forms.DataGridViewHeaderBorderStyle.Single
        Me.EnableHeadersVisualStyles = False
        Me.AutoSize = False
        Me.AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.AutoSizeRowsMode = Windows.Forms.DataGridViewAutoSizeRowsMode.None
        Me.MultiSelect = True
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' fontSize8 comes from outside this class; if building the font from it throws, 8-point
        ' Arial is used.
        Try
            Me.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Catch ex As Exception
            Me.Font = New Font("Arial", 8, FontStyle.Regular)
        End Try
    End Sub
    ''' <summary>
    ''' This empty override skips the base, so CellFormatting handlers are never raised and cells
    ''' are formatted only through their cell styles.
    ''' </summary>
    Protected Overrides Sub OnCellFormatting(e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
    End Sub
    ''' <summary>
    ''' The selection mode is switched before the base handles the click, so that click selects the
    ''' whole column. DataGridView refuses ColumnHeaderSelect while any column sorts automatically,
    ''' so every column needs a non-automatic SortMode.
    ''' </summary>
    Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        Me.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
        MyBase.OnColumnHeaderMouseClick(e)
    End Sub
    ''' <summary>
    ''' The switch comes before the base call so the same click selects the whole row.
    ''' </summary>
    Protected Overrides Sub OnRowHeaderMouseClick(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        Me.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        MyBase.OnRowHeaderMouseClick(e)
    End Sub
    ''' <summary>
    ''' A click with Shift, Ctrl or Alt held skips the base, so neither the grid's own click
    ''' handling nor CellMouseDown handlers see it.
    ''' </summary>
    Protected Overrides Sub OnCellMouseDown(ByVal e As DataGridViewCellMouseEventArgs)
        If Control.ModifierKeys = Keys.None Then
            MyBase.OnCellMouseDown(e)
        Else
            'do nothing 
        End If
    End Sub

    ''' <summary>
    ''' Clearing the flag here means it describes only the edit now starting.
    ''' </summary>
    Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
        _myEscKeyPressedFlag = False
        MyBase.OnCellBeginEdit(e)
    End Sub

    ''' <summary>
    ''' Enter is rewritten as Ctrl+Enter, which the base treats as a commit without the usual move
    ''' to the next row, so the current cell stays put. Escape still goes to the base and cancels
    ''' the edit after the flag is set.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            _myEscKeyPressedFlag = True
        End If
        If keyData = Keys.Return Then
            keyData = Keys.Control Or Keys.Return
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Protected Overrides Sub OnRowPostPaint(ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs)
        MyBase.OnRowPostPaint(e)
    End Sub
    ''' <summary>
    ''' Row header cells (column -1) and column header cells (row -1) are drawn by hand; the corner
    ''' cell and data cells go to the base. Each header gets the cell back color, a grid-colored
    ''' line on its bottom and right edges, and centered text.
    ''' </summary>
    Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
        Dim backColorBrush As SolidBrush = New SolidBrush(e.CellStyle.BackColor)
        Dim myBackColorBrush As SolidBrush
        Dim myGridColorBrush As SolidBrush = New SolidBrush(Me.GridColor)
        Dim myColorBorder As Pen = New Pen(CType(myGridColorBrush, Brush))
        Dim myBlackLine As Pen = New Pen(System.Drawing.Color.Black, 4)
        Dim myStrFormat As StringFormat = New StringFormat

        ' The row-header fore color is used for the text of both header kinds.
        myBackColorBrush = New SolidBrush(Me.RowHeadersDefaultCellStyle.ForeColor)

        If e.ColumnIndex = -1 And e.RowIndex >= 0 Then
            'label col
            Dim myString As String
            e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
            e.Graphics.DrawLine(myColorBorder, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
            e.Graphics.DrawLine(myColorBorder, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
            myStrFormat.Alignment = StringAlignment.Center
            myStrFormat.LineAlignment = StringAlignment.Center
            ' loadLabels is indexed by row, so it needs an entry for every row.
            myString = arrayData.loadLabels(e.RowIndex)
            e.Graphics.DrawString(myString, e.CellStyle.Font, myBackColorBrush, e.CellBounds, myStrFormat)
            e.Handled = True
        End If
        If e.RowIndex = -1 And e.ColumnIndex >= 0 Then
            'rpm row
            Dim myString As String
            e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
            e.Graphics.DrawLine(myColorBorder, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
            e.Graphics.DrawLine(myColorBorder, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
            myStrFormat.Alignment = StringAlignment.Center
            myStrFormat.LineAlignment = StringAlignment.Center
            ' rpmArray is indexed by column and formatted with rpmFormat, so it needs an entry for
            ' every column.
            myString = arrayData.rpmArray(e.ColumnIndex).ToString(arrayData.rpmFormat)
            e.Graphics.DrawString(myString, e.CellStyle.Font, myBackColorBrush, e.CellBounds, myStrFormat)
            e.Handled = True
        End If
        ' The drawing objects are released on every call, whether or not a header was painted, and
        ' before the base paints.
        myColorBorder.Dispose()
        myBlackLine.Dispose()
        myGridColorBrush.Dispose()
        backColorBrush.Dispose()
        myBackColorBrush.Dispose()
        myStrFormat.Dispose()
        If e.Handled = False Then
            MyBase.OnCellPainting(e)
        End If
    End Sub

    ''' <summary>
    ''' The grid reuses its editing control between edits, so the handler is removed before it is
    ''' added to keep only one subscription. The cast assumes every column edits through a TextBox.
    ''' </summary>
    Private Sub MyDataGridView_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles MyBase.EditingControlShowing
        Dim tb As TextBox = CType(e.Control, TextBox)
        RemoveHandler tb.KeyPress, AddressOf TextBox_KeyPress
        AddHandler tb.KeyPress, AddressOf TextBox_KeyPress
    End Sub
    ''' <summary>
    ''' Only digits, '.', '-' and Backspace reach the text box; any other character is marked
    ''' handled and dropped. Only the characters are checked, not their order, so "-1.2.3" can be
    ''' typed. Example: typing "1e5" gives "15".
    ''' </summary>
    Private Sub TextBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = "." Or e.KeyChar = "-" Then Return
        If e.KeyChar = vbBack Then Return
        e.Handled = True
    End Sub
End Class
Public Class MyOtherDataGridView
    Inherits DataGridView
    ''' <summary>
    ''' Codes set by the caller. _myTypeFlag picks the row-header text, and _myUnitFlag picks the
    ''' column-header and corner texts. The setters only store the value, so the grid must be
    ''' repainted to show a change.
    ''' </summary>
    Dim _myTypeFlag, _myUnitFlag As Byte
    Dim _myEscKeyPressedFlag As Boolean

    Public Property myEscKeyPressedFlag() As Boolean
        Get
            Return _myEscKeyPressedFlag
        End Get
        Set(value As Boolean)
            _myEscKeyPressedFlag = value
        End Set
    End Property
    Property MyTypeFlag() As Byte
        Get
            Return _myTypeFlag
        End Get
        Set(ByVal value As Byte)
            _myTypeFlag = value
        End Set
    End Property
    Property MyUnitFlag() As Byte
        Get
            Return _myUnitFlag
        End Get
        Set(ByVal value As Byte)
            _myUnitFlag = value
        End Set
    End Property

    ''' <summary>
    ''' The setup matches MyDataGridView, but an exception while building the font is not caught
    ''' here.
    ''' </summary>
    Public Sub New()
        Me.Visible = False
        Me.EditMode = Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.ShowEditingIcon = False
        Me.ShowRowErrors = False
        Me.ShowCellToolTips = False
        Me.ShowCellErrors = False
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToResizeColumns = False
        Me.AllowUserToResizeRows = False
        Me.ColumnHeadersHeightSizeMode = Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RowHeadersWidthSizeMode = Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.ColumnHeadersBorderStyle = Windows.Forms.DataGridViewHeaderBorderStyle.Single
        Me.EnableHeadersVisualStyles = False

        Me.AutoSize = False
        Me.AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.AutoSizeRowsMode = Windows.Forms.DataGridViewAutoSizeRowsMode.None
        Me.MultiSelect = True
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
    End Sub
    Protected Overrides Sub OnCellFormatting(e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
    End Sub
    Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        Me.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
        MyBase.OnColumnHeaderMouseClick(e)
    End Sub

    Protected Overrides Sub OnRowHeaderMouseClick(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        Me.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        MyBase.OnRowHeaderMouseClick(e)
    End Sub

    Protected Overrides Sub OnCellMouseDown(ByVal e As DataGridViewCellMouseEventArgs)
        If Control.ModifierKeys = Keys.None Then
            MyBase.OnCellMouseDown(e)
        Else
            'do nothing 
        End If
    End Sub

    Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
        _myEscKeyPressedFlag = False
        MyBase.OnCellBeginEdit(e)
    End Sub

    ''' <summary>
    ''' Escape and Enter are handled as in MyDataGridView.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            _myEscKeyPressedFlag = True
        End If
        If keyData = Keys.Return Then
            keyData = Keys.Control Or Keys.Return
        End If
        ' For Tab and Shift+Tab the function ends without a Return, so it gives False and the base
        ' never handles them as dialog keys.
        If keyData = Keys.Tab Or keyData = (Keys.Shift Or Keys.Tab) Then
            'not handled
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function
    ''' <summary>
    ''' Every row header cell shows the same unit text, chosen by _myTypeFlag. Column header cells,
    ''' including the top-left corner at column -1, show text chosen by _myUnitFlag. Data cells go
    ''' to the base.
    ''' </summary>
    Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
        If e.ColumnIndex = -1 And e.RowIndex >= 0 Then
            Dim backColorBrush As SolidBrush = New SolidBrush(e.CellStyle.BackColor)
            Dim myGridColorBrush As SolidBrush = New SolidBrush(Me.GridColor)
            Dim myColorBorder As Pen = New Pen(CType(myGridColorBrush, Brush))
            Dim myStrFormat As StringFormat = New StringFormat
            Dim myBackColorBrush As SolidBrush = New SolidBrush(Me.RowHeadersDefaultCellStyle.ForeColor)
            ' The Finally block releases the drawing objects and marks the cell handled even if
            ' drawing throws.
            Try
                'label col
                Dim myString As String
                e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                e.Graphics.DrawLine(myColorBorder, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(myColorBorder, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                myStrFormat.Alignment = StringAlignment.Center
                myStrFormat.LineAlignment = StringAlignment.Center
                Select Case _myTypeFlag
                    Case 0
                        myString = "%"
                    Case 1
                        myString = "deg"
                    Case 2
                        myString = "ms"
                    Case 3
                        myString = "RPM"
                    Case 4
                        myString = "psi"
                    Case 5
                        myString = "kPa"
                    Case 6
                        myString = "Lambda"
                    Case 7
                        myString = "g/rev"
                    ' Codes above 7 leave the row headers blank.
                    Case Else
                        myString = " "
                End Select
                e.Graphics.DrawString(myString, e.CellStyle.Font, myBackColorBrush, e.CellBounds, myStrFormat)
            Finally
                myColorBorder.Dispose()
                myGridColorBrush.Dispose()
                backColorBrush.Dispose()
                myBackColorBrush.Dispose()
                myStrFormat.Dispose()
                e.Handled = True
            End Try
        End If
        ' Allowing a ColumnIndex of -1 brings the corner cell here, since the first block needs a
        ' RowIndex of at least 0.
        If e.RowIndex = -1 And e.ColumnIndex >= -1 Then
            'Label row
            Dim backColorBrush As SolidBrush = New SolidBrush(e.CellStyle.BackColor)
            Dim myGridColorBrush As SolidBrush = New SolidBrush(Me.GridColor)
            Dim myColorBorder As Pen = New Pen(CType(myGridColorBrush, Brush))
            Dim myStrFormat As StringFormat = New StringFormat
            Dim myBackColorBrush As SolidBrush = New SolidBrush(Me.RowHeadersDefaultCellStyle.ForeColor)
            Try
                e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                e.Graphics.DrawLine(myColorBorder, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(myColorBorder, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                myStrFormat.Alignment = StringAlignment.Center
                myStrFormat.LineAlignment = StringAlignment.Center
                Dim myString As String
                ' The corner cell names the unit; columns 0 and up get the value for that column.
                If e.ColumnIndex = -1 Then
                    Select Case _myUnitFlag
                        Case 0
                            myString = myDegChar & "F"
                        Case 1
                            myString = myDegChar & "C"
                        Case 2
                            myString = "Volts"
                        Case 3
                            myString = "Volts"
                        Case 4
                            myString = "Index"
                        Case 5
                            myString = "psi"
                        Case 6
                            myString = "kPa"
                        Case 7
                            myString = "RPM"
                        Case Else
                            myString = ""
                    End Select
                    e.Graphics.DrawString(myString, e.CellStyle.Font, myBackColorBrush, e.CellBounds, myStrFormat)
                Else
                    Dim myValue As Single
                    ' Values grow by a fixed step per column. For column 4: code 0 gives -40+80,
                    ' shown "40"; code 1 gives "0"; code 2 gives 8+2, shown "10.0"; code 3 gives
                    ' "1.25"; code 5 gives "4.0"; code 6 gives 27.575, shown "27.6".
                    Select Case _myUnitFlag
                        Case 0
                            myValue = -40 + (20 * e.ColumnIndex)
                            myString = myValue.ToString("F0")
                        Case 1
                            myValue = -40 + (10 * e.ColumnIndex)
                            myString = myValue.ToString("F0")
                        Case 2
                            myValue = 8 + (0.5 * e.ColumnIndex)
                            myString = myValue.ToString("F1")
                        Case 3
                            myValue = 0.3125 * e.ColumnIndex
                            myString = myValue.ToString("F2")
                        Case 5
                            myValue = e.ColumnIndex
                            myString = myValue.ToString("F1")
                        Case 6
                            myValue = 6.89375 * e.ColumnIndex
                            myString = myValue.ToString("F1")
                        Case 7
                            ' rpmLabels needs an entry for every column.
                            myString = arrayData.rpmLabels(e.ColumnIndex)
                        Case Else
                            ' Code 4 and codes above 7 number the columns from 1, so column 0
                            ' shows "1"; the Integer is converted to text implicitly.
                            myString = e.ColumnIndex + 1
                    End Select
                    e.Graphics.DrawString(myString, e.CellStyle.Font, myBackColorBrush, e.CellBounds, myStrFormat)
                End If
            Finally
                myColorBorder.Dispose()
                myGridColorBrush.Dispose()
                backColorBrush.Dispose()
                myBackColorBrush.Dispose()
                myStrFormat.Dispose()
                e.Handled = True
            End Try
        End If
        If e.Handled = False Then
            MyBase.OnCellPainting(e)
        End If
    End Sub

    ''' <summary>
    ''' As in MyDataGridView, one KeyPress subscription is kept on the reused TextBox editor.
    ''' </summary>
    Private Sub MyOtherDataGridView_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles MyBase.EditingControlShowing
        Dim tb As TextBox = CType(e.Control, TextBox)
        RemoveHandler tb.KeyPress, AddressOf TextBox_KeyPress
        AddHandler tb.KeyPress, AddressOf TextBox_KeyPress
    End Sub
    ''' <summary>
    ''' Only digits, '.', '-' and Backspace get through; any other character is dropped.
    ''' </summary>
    Private Sub TextBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = "." Or e.KeyChar = "-" Then Return
        If e.KeyChar = vbBack Then Return
        e.Handled = True
    End Sub

End Class

Public Class MyFrameBox
    Inherits GroupBox
    ''' <summary>
    ''' Defaults to black; the setter only stores the color, so a change shows at the next repaint.
    ''' </summary>
    Private _borderColor As Color = Color.Black

    Public Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(value As Color)
            _borderColor = value
        End Set
    End Property

    ''' <summary>
    ''' This replaces the GroupBox painting: MyBase.OnPaint is not called, so the standard frame and
    ''' Paint handlers do not run. Example: a 200×100 client area with a caption 14 high gives a
    ''' frame at Y 7, height 100-7-1 = 92 and width 199.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim tSize As SizeF = e.Graphics.MeasureString(Me.Text, Me.Font)
        Dim borderRect As Rectangle = Me.ClientRectangle
        Dim borderPen As New Pen(Me.BorderColor)
        ' Inset alignment, together with the one-pixel trims on width and height, keeps the right
        ' and bottom lines inside the client area.
        borderPen.Alignment = Drawing2D.PenAlignment.Inset
        borderPen.LineJoin = Drawing2D.LineJoin.Round
        ' The frame starts half the caption height down, so the caption sits on its top line.
        borderRect.Y = CInt(borderRect.Y + (tSize.Height / 2))
        borderRect.Height = CInt(borderRect.Height - (tSize.Height / 2) - 1)
        borderRect.Width = borderRect.Width - 1
        e.Graphics.DrawRectangle(borderPen, borderRect)
        Dim textRect As Rectangle = Me.ClientRectangle
        ' The caption starts 6 pixels in, and its box is 4 pixels wider than the measured text.
        textRect.X = textRect.X + 6
        textRect.Width = CInt(tSize.Width + 4)
        textRect.Height = CInt(tSize.Height)
        Using backBrush As New System.Drawing.SolidBrush(Me.BackColor), foreBrush As New System.Drawing.SolidBrush(Me.ForeColor)
            ' Filling the caption box with BackColor blanks the frame line behind the text.
            e.Graphics.FillRectangle(backBrush, textRect)
            e.Graphics.DrawString(Me.Text, Me.Font, foreBrush, textRect)
        End Using
        borderPen.Dispose()
    End Sub
End Class


Public Class MyToolStripCheckBox
    Inherits ToolStripControlHost

    ''' <summary>
    ''' The CheckBox is created here and read back through Control.
    ''' </summary>
    Public Sub New()
        MyBase.New(New CheckBox())

    End Sub

    ''' <summary>
    ''' The cast holds because the constructor hosts a CheckBox.
    ''' </summary>
    Private ReadOnly Property CheckBoxControl() As CheckBox
        Get
            Return CType(Me.Control, CheckBox)
        End Get
    End Property

    Public Property Checked() As Boolean
        Get
            Return CheckBoxControl.Checked
        End Get
        Set(value As Boolean)
            CheckBoxControl.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' The base calls these methods when the control is hosted and when it is released, so the
    ''' forwarding handler lives exactly as long as the hosting.
    ''' </summary>
    Protected Overrides Sub OnSubscribeControlEvents(control As Control)
        MyBase.OnSubscribeControlEvents(control)
        Dim chkBox As CheckBox = CType(control, CheckBox)
        AddHandler chkBox.CheckedChanged, AddressOf CheckedChangedHandler
    End Sub

    Protected Overrides Sub OnUnsubscribeControlEvents(control As Control)
        MyBase.OnUnsubscribeControlEvents(control)
        Dim chkBox As CheckBox = CType(control, CheckBox)
        RemoveHandler chkBox.CheckedChanged, AddressOf CheckedChangedHandler
    End Sub

    Public Event CheckedChanged As EventHandler

    ''' <summary>
    ''' The event is raised again with Me as sender, so listeners get the tool strip item rather
    ''' than the inner CheckBox.
    ''' </summary>
    Private Sub CheckedChangedHandler(sender As Object, e As EventArgs)
        RaiseEvent CheckedChanged(Me, e)
    End Sub

End Class

Public Class MyToolStripButton
    Inherits ToolStripControlHost

    ''' <summary>
    ''' The hosted control is a new Button; no events are forwarded beyond what ToolStripControlHost
    ''' does itself.
    ''' </summary>
    Public Sub New()
        MyBase.New(New Button())

    End Sub
End Class

''' <summary>
''' A numeric text box. myValue holds the last accepted number; on leaving the box the text is
''' read, held to myMinValue..myMaxValue and shown again in myFormat, before LostFocus handlers run.
''' </summary>
Public Class MyTextBox
    Inherits TextBox
    Public Property myValue As Single
    Public Property myMinValue As Single = Single.MinValue
    Public Property myMaxValue As Single = Single.MaxValue
    Public Property myFormat As String = ""

    ''' <summary>
    ''' The text as a number held to the limits; text that is not a number gives myValue.
    ''' </summary>
    Public ReadOnly Property SingleValue As Single
        Get
            Dim value As Single
            ' Parsing uses the current culture. Example: with myValue 5, the text "abc" gives 5;
            ' with myMaxValue 100, the text "250" gives 100.
            If Not Single.TryParse(Me.Text, value) Then value = myValue
            If value < myMinValue Then value = myMinValue
            If value > myMaxValue Then value = myMaxValue
            Return value
        End Get
    End Property

    Protected Overrides Sub OnLostFocus(e As System.EventArgs)
        myValue = SingleValue
        ' Example: with myFormat "F1", the text "3.14159" is shown as "3.1"; with the default
        ' empty format, "12.50" is shown as "12.5".
        Me.Text = myValue.ToString(myFormat)
        MyBase.OnLostFocus(e)
    End Sub
End Class

''' <summary>
''' A text box for names.
''' </summary>
Public Class MyStringBox
    Inherits TextBox
End Class

Public Class MyToolStripTextBox
    Inherits ToolStripTextBox
End Class

''' <summary>
''' A plain grid that shows fixed rows and columns: no new row, no resizing, headers as set.
''' </summary>
Public Class simpleGrid
    Inherits DataGridView

    ''' <summary>
    ''' Both header bands are hidden, so only the cells show.
    ''' </summary>
    Public Sub New()
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToResizeColumns = False
        Me.AllowUserToResizeRows = False
        Me.ColumnHeadersHeightSizeMode = Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RowHeadersWidthSizeMode = Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.EnableHeadersVisualStyles = False
        Me.ShowCellToolTips = False
        Me.MultiSelect = True
        Me.RowHeadersVisible = False
        Me.ColumnHeadersVisible = False
    End Sub
End Class
