''' <summary>
''' Holds a set of values, each in a private field behind a read-write property that stores and
''' returns it with no checks, plus one read-only index derived from the sequence string. Fields can
''' be set in any order. The only link between them is Array_Index, which reads Sequence again on
''' every call.
''' </summary>
Public Class DataStructure
    Private strName As String
    Private intStart As Integer
    Private intLength As Integer
    Private intBLength As Integer
    Private strData As String
    Private intTag_Number As Integer
    Private intType As Integer
    Private intEleLen As Integer
    Private strSeq As String

#Region "Properties"
    ''' <summary>
    ''' Maps a one-letter Sequence to a fixed slot: T gives 0, G 1, C 2 and A 3. The match is exact
    ''' and case-sensitive, so "a", "AC" or Nothing match no case and return the default 0, the same
    ''' as "T".
    ''' </summary>
    Public ReadOnly Property Array_Index() As Integer
        Get
            Select Case strSeq
                Case "A"
                    Array_Index = 3
                Case "C"
                    Array_Index = 2
                Case "G"
                    Array_Index = 1
                Case "T"
                    Array_Index = 0
            End Select
        End Get
    End Property
    Public Property Sequence() As String
        Get
            Return strSeq
        End Get
        Set(ByVal Value As String)
            ' Changing Sequence changes what Array_Index returns next, since no index is cached.
            strSeq = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = strName
        End Get
        Set(ByVal Value As String)
            strName = Value
        End Set
    End Property

    Public Property Element_Lenght() As Integer
        Get
            Element_Lenght = intEleLen
        End Get
        Set(ByVal Value As Integer)
            intEleLen = Value
        End Set
    End Property

    Public Property Var_Type() As Integer
        Get
            Var_Type = intType
        End Get
        Set(ByVal Value As Integer)
            intType = Value
        End Set
    End Property

    Public Property Start() As Integer
        Get
            Start = intStart
        End Get
        Set(ByVal Value As Integer)
            intStart = Value
        End Set
    End Property

    Public Property Tag_Number() As Integer
        Get
            Tag_Number = intTag_Number
        End Get
        Set(ByVal Value As Integer)
            intTag_Number = Value
        End Set
    End Property

    Public Property Var_Length() As Integer
        Get
            Var_Length = intLength
        End Get
        Set(ByVal Value As Integer)
            intLength = Value
        End Set
    End Property

    ''' <summary>
    ''' byteLenght is kept apart from Var_Length, and setting one never updates the other.
    ''' </summary>
    Public Property byteLenght() As Integer
        Get
            byteLenght = intBLength
        End Get
        Set(ByVal Value As Integer)
            intBLength = Value
        End Set
    End Property

    Public Property dataString() As String
        Get
            dataString = strData
        End Get
        Set(ByVal Value As String)
            strData = Value
        End Set
    End Property
#End Region
End Class
