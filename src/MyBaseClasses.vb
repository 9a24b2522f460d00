' Place this data before I added numeric sort and descending numeric sort to Columns.
Public Enum MyGridSortModes    ' My Original header sort before I discovered the built-in numeric sort.
    ' To allow additional storage to be available in cells without messing with built-in mechanism
    StringCompare = -1
    NumericCompare = -2
    DescendingNumericCompare = -3
End Enum
Public Class MyBaseClass
    Public column() As Object
    Public cell(,) As Object


    Public Sub New()
    End Sub

    Public Sub New(ByVal a As Integer, ByVal b As Integer, ByVal c As Single, ByVal s As String)
    End Sub

    Public Sub New(ByVal a As Integer, ByVal b As Integer, ByVal c As Single, ByVal s As String, ByVal whole As Integer, ByVal dec As Integer)
    End Sub

    ''' <summary>
    ''' Both bounds are zero based: column gets MaxCols slots and cell is MaxCols by MaxRows. A
    ''' count of zero gives an upper bound of -1, which leaves that dimension empty.
    ''' </summary>
    Public Sub New(ByVal MaxCols As Integer, ByVal MaxRows As Integer)
        ReDim column(MaxCols - 1)
        ReDim cell(MaxCols - 1, MaxRows - 1)

    End Sub
End Class


Public Class MyCellClass
    Inherits MyBaseClass

    Public Selected As Boolean	 'Cell currently selected
    Public OldValue As Double		 'Old contents of cell - stored for Undo functionality

End Class


Class Boundry
    Public Top As Integer
    Public Left As Integer
    Public Right As Integer
    Public Bottom As Integer
    Public Row As Integer
    Public Col As Integer
End Class
