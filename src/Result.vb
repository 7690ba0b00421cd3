''' <summary>
''' Holds one alignment outcome: the reference with gap spaces, the query and its column form, the
''' direction, and the aligned pieces.
''' </summary>
Public Class Result
    Dim bResult As Boolean
    Dim bReverse As Boolean
    Dim strSpacedRef As String
    Dim strQuery As String
    Dim strColQuery As String
    Dim iQuery_Offset As Integer
    Dim lcolAlign As Collection
#Region "Properties"
    Public Property AlignCollection() As Collection
        Get
            AlignCollection = lcolAlign
        End Get
        Set(ByVal Value As Collection)
            lcolAlign = Value
        End Set
    End Property
    Public Property Start_Query_Offset() As Integer
        Get
            Start_Query_Offset = iQuery_Offset
        End Get
        Set(ByVal Value As Integer)
            iQuery_Offset = Value
        End Set
    End Property
    Public Property Success() As Boolean
        Get
            Success = bResult
        End Get
        Set(ByVal Value As Boolean)
            bResult = Value
        End Set
    End Property
    Public ReadOnly Property Orientation() As String
        Get
            If bReverse Then
                Orientation = "reverse"
            Else
                Orientation = "forward"
            End If
        End Get

    End Property
    Public Property Reverse() As Boolean
        Get
            Reverse = bReverse
        End Get
        Set(ByVal Value As Boolean)
            bReverse = Value
        End Set
    End Property
    Public Property Query() As String
        Get
            Query = strQuery
        End Get
        Set(ByVal Value As String)
            strQuery = Value
        End Set
    End Property
    Public Property ColQuery() As String
        Get
            ColQuery = strColQuery
        End Get
        Set(ByVal Value As String)
            strColQuery = Value
        End Set
    End Property
    Public Property Ref() As String
        Get
            Ref = strSpacedRef
        End Get
        Set(ByVal Value As String)
            strSpacedRef = Value
        End Set
    End Property
    ''' <summary>
    ''' Finds how many spaces sit in the shortest prefix of Ref that holds Start_Point non-space
    ''' characters. Each pass moves i forward by the count still missing, and the loop stops once
    ''' none is missing. For example, Ref "AC  GT" with Start_Point 3 gives i=5 and returns 2.
    ''' Substring throws if i runs past the end of Ref.
    ''' </summary>
    Public Function Get_Spaces(ByVal Start_Point As Integer) As Integer
        Dim i As Integer = Start_Point
        Dim Test_Value As Integer
        Do
            Test_Value = (Start_Point) - strSpacedRef.Substring(0, i).Replace(" ", "").Length
            i = i + Test_Value
        Loop Until Test_Value = 0
        Get_Spaces = i - Start_Point
    End Function
    ''' <summary>
    ''' Uses the same walk as Get_Spaces, then counts the spaces from that point to the end of Ref.
    ''' </summary>
    Public Function Get_End_Spaces(ByVal Start_Point As Integer) As Integer
        Dim i As Integer = Start_Point
        Dim Test_Value As Integer
        Do
            Test_Value = (Start_Point) - strSpacedRef.Substring(0, i).Replace(" ", "").Length
            i = i + Test_Value
        Loop Until Test_Value = 0
        Test_Value = strSpacedRef.Substring(i).Length - strSpacedRef.Substring(i).Replace(" ", "").Length
        Get_End_Spaces = Test_Value
    End Function
    Public ReadOnly Property Get_Query_Offset() As Integer
        Get
            Dim i As Integer
            ' Gaps are removed from the query before the search, so -1 means it does not appear as
            ' a contiguous run in ColQuery.
            i = strColQuery.IndexOf(strQuery.Replace(" ", ""))
            Get_Query_Offset = i
        End Get
    End Property
    Public ReadOnly Property Percent_C() As Single
        Get
            Try
                ' A Nothing query is caught and gives 0. Otherwise the result is the removed
                ' length times 100 over the full length, rounded to one decimal place.
                Percent_C = Math.Round((((strQuery.Length - strQuery.ToUpper.Replace("C", "").Length) * 100) / strQuery.Length), 1)
            Catch ex As Exception
                Percent_C = 0
            End Try
        End Get
    End Property
    Public ReadOnly Property Percent_G() As Single
        Get
            Try
                Percent_G = Math.Round((((strQuery.Length - strQuery.ToUpper.Replace("G", "").Length) * 100) / strQuery.Length), 1)
            Catch ex As Exception
                Percent_G = 0
            End Try
        End Get
    End Property
#End Region
End Class
