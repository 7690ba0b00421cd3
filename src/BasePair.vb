''' <summary>
''' Holds one base-call position: a key, X and Y values, the highest and second-highest peaks with
''' their indices, a spacing value, a quality value and four ratio scores kept in one array. The
''' ratio setters transform their input before storing it, and AverageScore takes the mean of those
''' stored values. The two letter properties read a zero Quality as "N". Otherwise BPHeterLetter
''' checks the second peak against the cutoff given to the constructor, and when that peak is tall
''' enough it turns the two peak indices into a two-base ambiguity letter.
''' </summary>
Public Class BasePair

    Private skey As String
    Private iY, iX As Integer
    Private iPeak, iIndex As Integer
    Private i2Peak, i2Index As Integer
    Private iSpace As Integer
    ''' <summary>
    ''' Bound (3) gives four slots, 0 to 3, which back Peak7Ratio, Peak3Ratio, SpaceRatio and
    ''' Distance in that order.
    ''' </summary>
    Private sProbCom(3) As Single
    Private sSmooth As Single
    Private sQ As Single
    ''' <summary>
    ''' Assigned only in the constructor.
    ''' </summary>
    Private sCutOff As Single

    Public Property Key() As String
        Get
            Return skey
        End Get
        Set(ByVal value As String)
            skey = value
        End Set
    End Property
    Public Property SmoothScore() As Single
        Get
            ' Inverted and floored at zero: a stored 0.25 reads as 0.6, and anything above 0.85
            ' reads as 0.
            Dim s As Single = 0.85 - sSmooth
            If s < 0 Then s = 0
            Return s
        End Get
        Set(ByVal value As Single)
            sSmooth = value
        End Set
    End Property
    Public Property Quality() As Single
        Get
            Return sQ
        End Get
        Set(ByVal value As Single)
            sQ = value
        End Set
    End Property
    Public ReadOnly Property AverageScore() As Single
        Get
            ' Averages the stored, already transformed scores, not the values passed to the
            ' setters.
            Return (sProbCom(0) + sProbCom(1) + sProbCom(2) + sProbCom(3)) / 4
        End Get
    End Property
    Public Property Peak7Ratio() As Single
        Get
            Return sProbCom(0)
        End Get
        Set(ByVal value As Single)
            sProbCom(0) = value
        End Set
    End Property
    Public Property Peak3Ratio() As Single
        Get
            Return sProbCom(1)
        End Get
        Set(ByVal value As Single)
            sProbCom(1) = value
        End Set
    End Property
    Public Property SpaceRatio() As Single
        Get
            Return sProbCom(2)
        End Get
        Set(ByVal value As Single)
            ' Stored inverted, so setting 0.2 reads back as 0.8.
            sProbCom(2) = 1 - value
        End Set
    End Property
    Public Property Distance() As Single
        Get
            Return sProbCom(3)
        End Get
        Set(ByVal value As Single)
            ' Scaled against 20 and inverted: setting 5 reads 0.75, and values above 20 go
            ' negative.
            sProbCom(3) = 1 - (value / 20)
        End Set
    End Property
    Public Property Space() As Integer
        Get
            Return iSpace
        End Get
        Set(ByVal value As Integer)
            iSpace = value
        End Set
    End Property
    Public Property SecondPeakHeight() As Integer
        Get
            Return i2Peak
        End Get
        Set(ByVal value As Integer)
            i2Peak = value
        End Set
    End Property
    Public Property SecondPeakIndex() As Integer
        Get
            Return i2Index
        End Get
        Set(ByVal value As Integer)
            i2Index = value
        End Set
    End Property
    Public Property PeakHeight() As Integer
        Get
            Return iPeak
        End Get
        Set(ByVal value As Integer)
            iPeak = value
        End Set
    End Property
    Public Property PeakIndex() As Integer
        Get
            Return iIndex
        End Get
        Set(ByVal value As Integer)
            iIndex = value
        End Set
    End Property
    Public ReadOnly Property BpnLetter() As String
        Get
            ' A Quality of exactly zero overrides Y, so an unscored position reads as "N" whatever
            ' base Y holds.
            If sQ = 0 Then
                Return "N"
            Else
                ' Y holds the character code of the called base.
                Return Chr(iY)
            End If
        End Get
    End Property
    Public ReadOnly Property BPHeterLetter() As String
        Get
            If sQ = 0 Then Return "N"
            ' It's a real base now...
            If PeakHeight * sCutOff >= SecondPeakHeight Then
                Return Chr(iY)
            Else
                ' Decide on second letter
                Select Case iIndex + (4 * i2Index)
                    Case 0 : Return "T"
                    Case 1, 4 : Return "K"
                    Case 2, 8 : Return "Y"
                    Case 3, 12 : Return "W"
                    Case 5 : Return "G"
                    Case 6, 9 : Return "S"
                    Case 7, 13 : Return "R"
                    Case 10 : Return "C"
                    Case 11, 14 : Return "M"
                    Case 15 : Return "A"
                    Case Else : Return "N"
                End Select
            End If
        End Get
    End Property
    ''' <summary>
    ''' Chr turns this value into the called letter, so it must be a valid character code or the
    ''' letter properties throw.
    ''' </summary>
    Public Property Y() As Integer
        Get
            Return iY
        End Get
        Set(ByVal value As Integer)
            iY = value
        End Set
    End Property
    Public Property X() As Integer
        Get
            Return iX
        End Get
        Set(ByVal value As Integer)
            iX = value
        End Set
    End Property
    ''' <summary>
    ''' The class has no parameterless constructor, so every instance must be given its heterozygote
    ''' cutoff here.
    ''' </summary>
    Public Sub New(ByVal cutOff As Single)
        ' The cutoff is fixed per instance and is read only by BPHeterLetter.
        sCutOff = cutOff
    End Sub
End Class
