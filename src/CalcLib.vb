' Numeric helpers over integer and byte arrays. They pull a row or column out of a byte matrix or
' sum one, gather values by index, and find indices above or below a threshold. They also compute
' means, the maximum with its position, correlation over a range of shifts, degree-to-radian
' conversion, and a full-width character test. Each function is stateless.
Imports System
Module CalcLib
    ''' <summary>
    ''' A way of 1 returns row index across the second dimension, and any other way returns column
    ''' index. Example: for a 2×3 src, way 1 and index 0 give src(0,0), src(0,1), src(0,2).
    ''' </summary>
    Function MatrixtoArray(ByRef src As Byte(,), ByVal index As Integer, ByVal way As Integer) As Integer()
        Dim dst() As Integer
        Dim i As Integer
        If way = 1 Then
            ReDim dst(src.GetLength(1) - 1)
            For i = 0 To src.GetLength(1) - 1
                dst(i) = src(index, i)
            Next
        Else
            ReDim dst(src.GetLength(0) - 1)
            For i = 0 To src.GetLength(0) - 1
                dst(i) = src(i, index)
            Next
        End If
        Return dst
    End Function

    ''' <summary>
    ''' Gathers array values at the given positions: array {5,6,7} with index {2,0} gives {7,5}.
    ''' </summary>
    Function Cache(ByRef array() As Integer, ByRef index() As Integer) As Integer()
        Dim ret(index.Length - 1) As Integer
        Dim i As Integer
        For i = 0 To index.Length - 1
            ret(i) = array(index(i))
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Returns the indices of elements &gt;= th. When none qualify it returns Nothing rather than
    ''' an empty array, so callers must check for it.
    ''' </summary>
    Function Find_MORE(ByRef array() As Integer, ByVal th As Double) As Integer()
        Dim i As Integer
        Dim ret() As Integer
        ReDim ret(array.Length - 1)
        Dim cnt As Integer = 0
        For i = 0 To array.Length - 1
            If array(i) >= th Then
                ret(cnt) = i
                cnt = cnt + 1
            End If
        Next
        If cnt > 0 Then
            ReDim Preserve ret(cnt - 1)
        Else
            ret = Nothing
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Works like Find_MORE but uses strict less-than.
    ''' </summary>
    Function Find_LESS(ByRef array() As Integer, ByVal th As Double) As Integer()
        Dim i As Integer
        Dim ret() As Integer
        ReDim ret(array.Length - 1)
        Dim cnt As Integer = 0
        For i = 0 To array.Length - 1
            If array(i) < th Then
                ret(cnt) = i
                cnt = cnt + 1
            End If
        Next
        If cnt > 0 Then
            ReDim Preserve ret(cnt - 1)
        Else
            ret = Nothing
        End If
        Return ret
    End Function

    Function Mean(ByRef array() As Integer) As Double
        Dim i As Integer
        Dim cnt As Double = 0
        For i = 0 To array.Length - 1
            cnt = cnt + array(i)
        Next
        ' An empty array gives 0/0, which is NaN in Double.
        Return cnt / array.Length
    End Function
    Function Mean(ByRef array() As Double) As Double
        Dim i As Integer
        Dim cnt As Double = 0
        For i = 0 To array.Length - 1
            cnt = cnt + array(i)
        Next
        Return cnt / array.Length
    End Function

    ''' <summary>
    ''' Returns {maximum, index}. The strict comparison keeps the first position on ties, so {3,7,7}
    ''' gives {7,1}. The array must not be empty.
    ''' </summary>
    Function Max(ByRef a As Integer()) As Integer()
        Dim ret(1) As Integer
        Dim i As Integer
        ret(0) = a(0)
        ret(1) = 0
        For i = 0 To a.Length - 1
            If ret(0) < a(i) Then
                ret(0) = a(i)
                ret(1) = i
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' For each offset from -ind to ind, sums a1 against a2 shifted by that offset over an overlap
    ''' of a1.Length-|offset| items, storing the total in slot offset+ind. Example: a1=a2={1,2} with
    ''' ind 1 gives {2,5,2}. a2 must be at least as long as a1.
    ''' </summary>
    Function Conv(ByRef a1 As Integer(), ByRef a2 As Integer(), ByRef ind As Integer) As Integer()
        Dim diver As Integer
        Dim i As Integer
        Dim ret As Integer()
        ReDim ret(2 * ind)
        For diver = -ind To ind
            ret(diver + ind) = 0
            For i = 0 To (a1.Length - Math.Abs(diver) - 1)
                ret(diver + ind) = ret(diver + ind) + a1(Math.Max(diver, 0) + i) * a2(Math.Max(-diver, 0) + i)
            Next
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Defaults to per-column sums.
    ''' </summary>
    Function SumMatrix(ByRef matrix As Byte(,)) As Integer()
        Return SumMatrix(matrix, 1)
    End Function

    Function SumMatrix(ByRef matrix As Byte(,), ByRef reg As Integer) As Integer()
        Dim ret() As Integer
        Dim i, j As Integer
        Dim b1 As Integer = matrix.GetLength(0)
        Dim b2 As Integer = matrix.GetLength(1)
        ' reg 1 gives one total per second-dimension index, summed down the first dimension. Any
        ' other value gives one total per first-dimension index.
        If reg = 1 Then
            ReDim ret(b2 - 1)
            For i = 0 To b2 - 1
                ret(i) = 0
                For j = 0 To b1 - 1
                    ret(i) = ret(i) + matrix(j, i)
                Next
            Next
        Else
            ReDim ret(b1 - 1)
            For i = 0 To b1 - 1
                ret(i) = 0
                For j = 0 To b2 - 1
                    ret(i) = ret(i) + matrix(i, j)
                Next
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Example: 180 degrees becomes π.
    ''' </summary>
    Function ToRadian(ByRef Degrees As Double) As Double
        Return (Degrees * (Math.PI / 180.0))
    End Function

    ''' <summary>
    ''' Compares the character count with the Shift_JIS byte count, so any double-byte character
    ''' makes them differ. "12" gives false, while full-width "１２" (4 bytes) gives true.
    ''' </summary>
    Public Function IsZenkaku(ByVal Value As String) As Boolean
        Dim iLen As Integer
        'Value文字列のバイト数を取得
        iLen = _
          System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(Value)
        Return (Len(Value) <> iLen)
    End Function
End Module
