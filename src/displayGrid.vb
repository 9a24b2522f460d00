''' <summary>
''' A DataGridView subclass set up as a fixed, read-only grid of light-blue cells with no headers,
''' scrollbars or visible selection, which draws every cell itself. The constructor sets its
''' behaviour and styling, and OnCellPainting then fills each cell, draws thick black lines below
''' every row except the last and right of odd-indexed columns except the last, and centres the
''' cell's text.
''' </summary>
Public Class displayGrid
    Inherits DataGridView

    Sub New()
        ' Kept hidden while the properties are set, then shown again further down.
        Me.Visible = False                      'Not yet visible

        Me.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.ShowEditingIcon = False
        Me.ShowRowErrors = False
        Me.ShowCellToolTips = False
        Me.ShowCellErrors = False
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToResizeColumns = True
        Me.AllowUserToResizeRows = False
        Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        Me.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me.EnableHeadersVisualStyles = False

        Me.AutoSize = False
        Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Me.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        Me.MultiSelect = False
        Me.DoubleBuffered = True

        Me.Enabled = True

        Me.DefaultCellStyle.BackColor = Color.LightBlue
        Me.DefaultCellStyle.ForeColor = Color.Black
        ' Selection colours copy the normal colours, so a selected cell looks the same as any
        ' other.
        Me.DefaultCellStyle.SelectionBackColor = DefaultCellStyle.BackColor
        Me.DefaultCellStyle.SelectionForeColor = DefaultCellStyle.ForeColor
        Me.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Me.RowHeadersVisible = False
        Me.ColumnHeadersVisible = False
        Me.ReadOnly = True
        Me.Visible = True

        ' Starts as a single row and column.
        Me.ColumnCount = 1
        Me.RowCount = 1
        Me.ScrollBars = ScrollBars.None

        ' These later settings override the earlier ones: tooltips are turned on and column
        ' resizing is turned off.
        Me.ShowCellToolTips = True
        Me.AllowUserToResizeColumns = False
        Me.AllowUserToResizeRows = False

    End Sub

    Protected Overrides Sub OnCellPainting(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        Dim bgc2 As New SolidBrush(e.CellStyle.BackColor)
        Dim txt As New SolidBrush(e.CellStyle.ForeColor)
        Dim sf As New StringFormat()
        Dim pegrid As New Pen(Color.Black, 4)
        Dim mod2 As Integer
        Try
            ' Marking the event handled tells the grid to skip its default painting for this cell.
            e.Handled = True

            e.Graphics.FillRectangle(bgc2, e.CellBounds)
            'If at the bottom, don't draw line
            If Not e.RowIndex = Me.RowCount - 1 Then
                'Not at bottom. Draw the button separators
                e.Graphics.DrawLine(pegrid, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right, e.CellBounds.Bottom - 1)
            End If

            ' Columns are paired as 0-1, 2-3 and so on; for example, column 3 gives remainder 1,
            ' so a line is drawn at its right edge unless it is the last column.
            Math.DivRem(e.ColumnIndex, 2, mod2) 'see if odd column.... 2 columns are used on each row
            If (mod2 = 1) And Not e.ColumnIndex = Me.ColumnCount - 1 Then
                ' The 4-pixel pen is drawn two pixels inside the right edge so the line stays
                ' within the cell.
                e.Graphics.DrawLine(pegrid, e.CellBounds.Right - 2, e.CellBounds.Top - 1, e.CellBounds.Right - 2, e.CellBounds.Bottom - 1)
            End If

            ' Set the format that is to be applied to the grid text
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            ' Paint each cell and change its background and location of text
            e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, txt, e.CellBounds, sf)
        Catch

        Finally
            ' The brushes, pen and format are released whether or not drawing throws.
            bgc2.Dispose()
            txt.Dispose()
            sf.Dispose()
            pegrid.Dispose()
        End Try
        If e.Handled = False Then
            MyBase.OnCellPainting(e)
        End If
    End Sub

End Class
