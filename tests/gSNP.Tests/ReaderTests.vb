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
        Using frm As New gSNP.Picture
            Assert.Equal(1, CallPrivate(frm, reader, p, True))
            Assert.Contains(Seq.Substring(2, Seq.Length - 4), Sequence(frm))
            Assert.StartsWith(title, frm.Text)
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
