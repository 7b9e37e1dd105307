''' <summary>
''' Event data carrying a grid cell's column and row indexes. Both are plain read-write integers
''' with no range checks and default to zero.
''' </summary>
Public Class CellEventArgs
    Inherits EventArgs

    Private _ColumnIndex As Integer
    Private _RowIndex As Integer

    Public Property ColumnIndex() As Integer
        Get
            Return Me._ColumnIndex
        End Get
        Set(ByVal Value As Integer)
            Me._ColumnIndex = Value
        End Set
    End Property

    Public Property RowIndex() As Integer
        Get
            Return Me._RowIndex
        End Get
        Set(ByVal Value As Integer)
            Me._RowIndex = Value
        End Set
    End Property

End Class
