''' <summary>
''' Presets a DataGridView as a plain status table: it starts hidden, shows no row or column
''' headers, blocks adding, deleting and row resizing, and turns off automatic sizing so the owning
''' form sets every size itself. Selection colors equal the normal cell colors, so a selected cell
''' looks like the rest; the owner adds columns and rows, fills them and makes the grid visible.
''' </summary>
Public Class statusGrid
    Inherits DataGridView

    Sub New()
        Visible = False
        EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        ShowEditingIcon = False
        ShowRowErrors = False
        ShowCellToolTips = False
        ShowCellErrors = False

        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToResizeColumns = True
        AllowUserToResizeRows = False
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        EnableHeadersVisualStyles = False
        AutoSize = False
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        MultiSelect = False
        DoubleBuffered = True
        Enabled = True

        DefaultCellStyle.BackColor = Color.LightBlue                            ' grid background color
        DefaultCellStyle.ForeColor = Color.Black                                'grid text color
        DefaultCellStyle.SelectionBackColor = DefaultCellStyle.BackColor
        DefaultCellStyle.SelectionForeColor = DefaultCellStyle.ForeColor
        DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        RowHeadersVisible = False
        ColumnHeadersVisible = False
    End Sub

End Class
