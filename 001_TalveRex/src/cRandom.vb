Option Explicit On 

Public Class cRandom
    ''左闭右开
    Function RangedRandom(ByVal lowerBound As Integer, ByVal upperBound As Integer) As Object ''产生随机数
        Dim tmpRandom
        tmpRandom = CInt(Int((upperBound - lowerBound) * Rnd() + lowerBound))
        RangedRandom = tmpRandom
    End Function

    ''' <summary>
    ''' Fills arraySize + 1 slots, from index 0 to arraySize. Without duplicates, each slot keeps
    ''' drawing until it gets a value not already stored, so the range must hold at least arraySize
    ''' + 1 values or the loop never ends.
    ''' </summary>
    Function RangedRandomArray(ByVal lowerBound As Integer, ByVal upperBound As Integer, ByVal arraySize As Integer, ByVal duplicates As Boolean) As Object
        ''产生指定元素组成数组
        Dim tmpArray(0 To arraySize)
        Dim i, tmpRandom, j, tmpFlag
        i = 0
        Do Until i = arraySize + 1
            tmpRandom = RangedRandom(lowerBound, upperBound)
            If Not duplicates Then
                tmpFlag = False
                ' Scans only the slots filled so far.
                For j = 0 To i - 1
                    If tmpRandom = tmpArray(j) Then
                        tmpFlag = True
                        Exit For
                    End If
                Next
                If tmpFlag = False Then
                    tmpArray(i) = tmpRandom
                    i = i + 1
                End If
            Else
                tmpArray(i) = tmpRandom
                i = i + 1
            End If
        Loop
        RangedRandomArray = tmpArray
    End Function
End Class
