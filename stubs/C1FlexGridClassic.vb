' STAND-IN for ComponentOne's C1FlexGridClassic grid, which cannot be had here. Only what
' ClsGlobal's LoadGrid, SaveGrid and LoadArray call: a Windows Forms control with Rows, Cols,
' ColWidth and the cells as its default property. It holds the values; it draws nothing.

Namespace C1.Win.C1FlexGrid.Classic

    Public Class C1FlexGridClassic
        Inherits Control

        Private mCells(-1, -1) As Object
        Private mWidths(-1) As Integer

        ''' <summary>
        ''' Growing keeps what the cells hold; shrinking drops the rows past the new count.
        ''' </summary>
        Public Property Rows As Integer
            Get
                Return mCells.GetLength(0)
            End Get
            Set(value As Integer)
                SetSize(value, Cols)
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return mCells.GetLength(1)
            End Get
            Set(value As Integer)
                SetSize(Rows, value)
                ReDim Preserve mWidths(value - 1)
            End Set
        End Property

        Public Property ColWidth(col As Integer) As Integer
            Get
                Return mWidths(col)
            End Get
            Set(value As Integer)
                mWidths(col) = value
            End Set
        End Property

        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Return mCells(row, col)
            End Get
            Set(value As Object)
                mCells(row, col) = value
            End Set
        End Property

        Private Sub SetSize(iRows As Integer, iCols As Integer)
            Dim cells(iRows - 1, iCols - 1) As Object
            For r As Integer = 0 To Math.Min(iRows, Rows) - 1
                For c As Integer = 0 To Math.Min(iCols, Cols) - 1
                    cells(r, c) = mCells(r, c)
                Next
            Next
            mCells = cells
        End Sub
    End Class

End Namespace
