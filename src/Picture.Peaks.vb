Partial Public Class Picture
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to 18 on each load and replaced by GetPeaks with 1.6 times the middle peak gap. The
    ''' two-argument Maxium_Intensity sizes its search window from it.
    ''' </summary>
    Private intGap As Integer

#Region "Enums"
    ''' <summary>
    ''' The readers store rsd, ab1 or scf in Current_type to record which reader filled ImageArray.
    ''' </summary>
    Public Enum Seq_Type
        txt = 0
        scf = 1
        ab1 = 2
        rsd = 3
        arg = 4
    End Enum
#End Region

#Region "Shared Functions"
    ''' <summary>
    ''' For each of the first 20 rows, returns the mean and spread of the nonzero values in columns
    ''' 0 to two before the last. Zeros shrink the divisor f, so 4, 0, 8 gives f 2, mean 6 and
    ''' spread 2. A row of only zeros gives NaN, since Single division by 0 does not throw.
    ''' </summary>
    Private Shared Function Peak_Stats(ByVal iSD(,) As Integer) As Single(,)
        Dim Stats(19, 1) As Single
        Dim i, m As Int32
        For m = 0 To 19
            Dim f As Integer = iSD.GetUpperBound(1) - 1
            Dim Sum As Single = 0, Standard As Single = 0
            For i = 0 To iSD.GetUpperBound(1) - 2
                If iSD(m, i) = 0 Then
                    f -= 1
                End If
                Sum += iSD(m, i)
            Next
            Sum = Sum / f
            For i = 0 To iSD.GetUpperBound(1) - 2
                If iSD(m, i) <> 0 Then
                    Standard += (iSD(m, i) - Sum) ^ 2
                End If
            Next
            Standard = Math.Sqrt(Standard / f)
            Stats(m, 0) = Sum
            Stats(m, 1) = Standard
        Next
        Return Stats
    End Function
    ''' <summary>
    ''' Max_Val starts at 0, so a window of only negative samples gives 0, and a failure returns the
    ''' highest value found so far.
    ''' </summary>
    Private Function Maxium_Intensity(ByVal Array_index As Integer, ByVal Array_point As Integer, ByVal PlusMinus As Integer) As Integer
        Dim i, Max_Val As Integer
        Try
            For i = Math.Max(Array_point - PlusMinus, 0) To Math.Min(Array_point + PlusMinus, ImageArray.GetUpperBound(1))
                If ImageArray(Array_index, i) > Max_Val Then
                    Max_Val = ImageArray(Array_index, i)
                End If
            Next
            Maxium_Intensity = Max_Val
        Catch ex As Exception
            Maxium_Intensity = Max_Val
        End Try

    End Function
    ''' <summary>
    ''' The window runs from intGap \ 4 - 2 before Array_point to intGap \ 4 + 2 after it, skipping
    ''' indices outside the array. With intGap 18 that is Array_point - 2 to Array_point + 6.
    ''' </summary>
    Private Function Maxium_Intensity(ByVal Array_index As Integer, ByVal Array_point As Integer) As Integer
        Dim i, Max_Val As Integer
        Dim Diff, Test_Value As Integer
        Try
            For i = Array_point - (intGap \ 4) + 2 To Array_point + (intGap \ 4) + 2
                If i >= 0 And i <= ImageArray.GetUpperBound(1) Then
                    If ImageArray(Array_index, i) > Max_Val Then
                        Max_Val = ImageArray(Array_index, i)
                    End If
                End If
            Next

            Test_Value = 10000000
            ' When the maximum equals the sample half a gap to either side, the higher sample of
            ' the flattest neighbouring pair is used instead, and the first flattest pair wins
            ' ties. Near either end of the array this read throws, and the first maximum is
            ' returned.
            If (Max_Val = ImageArray(Array_index, Array_point - (intGap \ 2))) Or (Max_Val = ImageArray(Array_index, Array_point + (intGap \ 2))) Then
                For i = Array_point - (intGap \ 4) + 2 To Array_point + (intGap \ 4) + 1
                    Diff = Math.Abs(ImageArray(Array_index, i) - ImageArray(Array_index, i + 1))
                    If Diff < Test_Value Then
                        Test_Value = Math.Abs(ImageArray(Array_index, i) - ImageArray(Array_index, i + 1))
                        If ImageArray(Array_index, i) > ImageArray(Array_index, i + 1) Then
                            Max_Val = ImageArray(Array_index, i)
                        Else : Max_Val = ImageArray(Array_index, i + 1)
                        End If
                    End If
                Next
                Maxium_Intensity = Max_Val
            Else
                Maxium_Intensity = Max_Val
            End If
        Catch ex As Exception
            Maxium_Intensity = Max_Val
        End Try

    End Function

    ''' <summary>
    ''' Scales entries 0 to 21 of row 1 in the last layer to parts per thousand of Average, in the
    ''' caller's array: 250 with Average 500 becomes 500.
    ''' </summary>
    Private Shared Function Adjust(ByVal PeakArray(,,) As Integer, ByVal Average As Single) As Integer(,,)
        Dim SNP_Array_Index As Integer = PeakArray.GetUpperBound(2)
        Dim i As Integer
        Dim a As Single = Average
        For i = 0 To 21
            PeakArray(1, i, SNP_Array_Index) = ((((PeakArray(1, i, SNP_Array_Index)) * 1000) / a))
        Next
        Return PeakArray
    End Function
#End Region

#Region " Normalise C,A,G,T values to 100"
    ''' <summary>
    ''' Adds three columns holding each row's mean, mean absolute deviation and maximum. ReDim
    ''' Preserve builds a new array, so callers must use the returned one, and the first two
    ''' dimensions must already be 2 by 22.
    ''' </summary>
    Private Shared Function Normalise(ByVal PeakArray(,,) As Integer) As Integer(,,)
        Dim i, m As Int32
        Dim LAverage As Int32 = PeakArray.GetUpperBound(2) + 3
        Dim SNP_Average As Integer = LAverage - 2
        Dim SD_Char As Integer = LAverage - 1
        ReDim Preserve PeakArray(1, 21, LAverage)
        Dim Max As Int32
        Dim Sum As Int32
        For m = 0 To 21
            For i = 0 To LAverage - 3
                Sum += PeakArray(1, m, i)
                If Max < PeakArray(1, m, i) Then
                    Max = PeakArray(1, m, i)
                End If
            Next
            ' After the loop, i is the number of original columns. Values of 10, 20 and 40 give
            ' mean 23, deviation 11 and maximum 40.
            Sum = Sum / i
            PeakArray(1, m, SNP_Average) = Sum
            PeakArray(1, m, LAverage) = Max
            Sum = Nothing
            Max = Nothing
        Next

        Dim Sum_Diff As Int32
        For m = 0 To 21
            For i = 0 To LAverage - 3
                Sum_Diff += Math.Abs(PeakArray(1, m, i) - PeakArray(1, m, SNP_Average))
            Next
            Sum_Diff = Sum_Diff / i
            PeakArray(1, m, SD_Char) = Sum_Diff
            Sum_Diff = Nothing
        Next


        Return PeakArray
    End Function
#End Region

End Class
