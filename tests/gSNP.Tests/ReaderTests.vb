Public Class ReaderTests
    Private Const Seq As String = "ACGTTGCAAGCTTAGCCATGGATCCGTACGATCGTAGCTAGGCTAACGTTGCAGT"

    Private Shared Function Write(ByVal kind As String, ByVal data(,) As Integer) As String
        Dim p As String = TempFile("." & kind.Substring(0, 3))
        Select Case kind
            Case "scf3" : WriteScf(p, data, "3.00")
            Case "scf2" : WriteScf(p, data, "2.00")
            Case "ab1" : WriteAbif(p, data, 9)
            Case "ab1raw" : WriteAbif(p, data, 1)
            Case Else : WriteRecords(p, data)
        End Select
        Return p
    End Function

    <Theory>
    <InlineData("scf3", "SCFOpen", "Staden trace of ")>
    <InlineData("scf2", "SCFOpen", "Staden trace of ")>
    <InlineData("ab1", "ABIOpen", "ABI trace of ")>
    <InlineData("ab1raw", "ABIRawOpen", "Raw ABI trace of ")>
    <InlineData("esd", "ESDOpen", "Processed MegaBace trace of ")>
    <InlineData("rsd", "OpenFile", "MegaBace trace of ")>
    Public Sub ReaderCallsTheTracesBases(ByVal kind As String, ByVal reader As String, ByVal title As String)
        ' OpenFile moves the T channel 5 samples back, so the .rsd trace has its T peaks 5 later.
        Dim p As String = Write(kind, Trace(Seq, If(kind = "rsd", 5, 0)))
        ' The file is held open for reading, as by another program.
        Using other As New IO.FileStream(p, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read), frm As New gSNP.Picture
            Assert.Equal(1, CallPrivate(frm, reader, p, True))
            Assert.Contains(Seq.Substring(2, Seq.Length - 4), Sequence(frm))
            Assert.StartsWith(title, frm.Text)
        End Using
    End Sub

    Private Shared Function Rated(ByVal bases As Collection, ByVal i As Integer) As gSNP.BasePair
        Return CType(bases(i.ToString), gSNP.BasePair)
    End Function

    <Fact>
    Public Sub ShortTracesAreCalledAndBasesAreRatedOnTheirNeighbours()
        ' The first peak of a trace is not called, so these call five and seven bases.
        For Each s As String In {"ACGTAC", "ACGTACGT"}
            Using frm As New gSNP.Picture
                Assert.Equal(1, CallPrivate(frm, "SCFOpen", Write("scf3", Trace(s)), True))
                Assert.Equal(s.Substring(1), Sequence(frm))
            End Using
        Next
        Using frm As gSNP.Picture = Loaded("ACGTTGCAAGCTTAGCCATGGA[AG]CCGTACGATCGTAGCTAGGCTAACGTTGCAGT")
            Dim bases As Collection = CType(GetField(frm, "colProb"), Collection)
            Dim m As Integer = Sequence(frm).IndexOf("R")
            ' A base's three-base ratio is the tallest second peak over the lowest peak of it and
            ' its two neighbours, so the mixed base and its neighbours have a high one.
            Assert.InRange(Rated(bases, m).Peak3Ratio, 0.6F, 0.8F)
            Assert.InRange(Rated(bases, m + 1).Peak3Ratio, 0.6F, 0.8F)
            Assert.InRange(Rated(bases, m - 2).Peak3Ratio, 0F, 0.1F)
            ' The smoothed score is the average score of bases m - 8 to m + 9, read as 0.85 less it.
            Dim average As Double = Enumerable.Range(m - 8, 18).Average(Function(j) Rated(bases, j).AverageScore)
            Assert.Equal(0.85 - average, Rated(bases, m).SmoothScore, 4)
        End Using
    End Sub

    <Theory>
    <InlineData("SCFOpen", "ab1")>
    <InlineData("ABIOpen", "ab1raw")>
    <InlineData("ABIRawOpen", "ab1")>
    <InlineData("ABIOpen", "scf3")>
    <InlineData("ESDOpen", "scf3")>
    <InlineData("OpenFile", "ab1")>
    Public Sub FileOfAnotherKindIsRefusedAndTheTraceStays(ByVal reader As String, ByVal kind As String)
        Using frm As gSNP.Picture = Loaded(Seq)
            Dim before As String = Sequence(frm)
            Assert.Equal(0, CallPrivate(frm, reader, Write(kind, Trace("GGGGCCCCAAAATTTTGGGGCCCCAAAATTTT")), True))
            Assert.Equal(0, CallPrivate(frm, reader, TempFile(".none"), True))
            Assert.Equal(before, Sequence(frm))
        End Using
    End Sub
End Class
