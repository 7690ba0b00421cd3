Imports System.IO

Public Class SnpTests
    ' [AG] is a mixed base: an A peak with a G peak 0.7 as high.
    Private Const Seq As String = "ACGTTGCAAGCTTAGCCATGGA[AG]CCGTACGATCGTAGCTAGGCTAACGTTGCAGTACGTTGCAAGCTTAGC"

    ''' <summary>
    ''' Application.OpenForms lists only open forms, so this finds the result windows that the hunts
    ''' have shown.
    ''' </summary>
    Private Shared Function ImageWindows() As List(Of gSNP.SNPImage)
        Return Application.OpenForms.OfType(Of gSNP.SNPImage).ToList
    End Function

    ''' <summary>
    ''' Closing all result windows before and after a test keeps the titles and counts to the
    ''' windows that test opened.
    ''' </summary>
    Private Shared Sub CloseImageWindows()
        For Each w As gSNP.SNPImage In ImageWindows()
            w.Close()
        Next
    End Sub

    <Fact>
    Public Sub HuntShowsTheMixedAndPlainCallsOnTheTargetsStrand()
        CloseImageWindows()
        Using frm As gSNP.Picture = Loaded(Seq)
            ' Each target is ten bases, the two alleles, then ten bases. The third is the reverse
            ' complement of GTACGATCGT, A, GCTAGGCTAA in the trace, so its plain A is reported as
            ' T on the reverse strand.
            For Each target As String In {"TAGCCATGGA_A_G_CCGTACGATC", "GTACGATCGT_A_C_GCTAGGCTAA", "TTAGCCTAGC_T_G_ACGATCGTAC"}
                CallPrivate(frm, "Split_Target", target)
                Dim res As gSNP.Result = CType(CallPrivate(frm, "SNP_Hunt", ""), gSNP.Result)
                Assert.True(res.Success)
            Next
            ' Only the text after the last colon is compared: the call and the strand.
            Dim titles As List(Of String) = ImageWindows().Select(Function(w) w.Text.Substring(w.Text.LastIndexOf(":"))).ToList
            Assert.Equal({": AG (forward)", ": A (forward)", ": T (reverse)"}, titles)
            ' Every window must hold an image and be shown modeless, so a hunt does not wait on
            ' it.
            Assert.True(ImageWindows().All(Function(w) w.picSnp.Image IsNot Nothing AndAlso Not w.Modal))
        End Using
        CloseImageWindows()
    End Sub

    <Fact>
    Public Sub SelectNucleotideHuntsTheBaseUnderTheCursor()
        CloseImageWindows()
        Using frm As gSNP.Picture = Loaded(Seq)
            frm.miSelectV.PerformClick()
            Assert.True(frm.miSelectV.Checked)
            ' Two pixels per scan: the click lands on the scan of the mixed base, called R.
            Dim colPBase As Collection = CType(GetField(frm, "colPBase"), Collection)
            ' colPBase is keyed by the called base's index as a string, and the point's X is that
            ' base's scan.
            Dim x As Integer = CType(colPBase(Sequence(frm).IndexOf("R").ToString), Point).X * 2 + 4
            CallPrivate(frm, "Pic_MouseUp", frm.P1, New MouseEventArgs(MouseButtons.Left, 1, x, 10, 0))
            ' The ten bases on each side of the clicked base become the hunt's flanks, the same as
            ' the first target in the test above.
            Assert.Equal("TAGCCATGGA", GetField(frm, "strStart"))
            Assert.Equal("CCGTACGATC", GetField(frm, "strEnd"))
            Assert.Equal(": AG (forward)", ImageWindows().Single.Text.Substring(ImageWindows().Single.Text.LastIndexOf(":")))
            frm.miSelectV.PerformClick()
            Assert.False(frm.miSelectV.Checked)
        End Using
        CloseImageWindows()
    End Sub

    <Fact>
    Public Sub BatchWritesResultsAndImagesForEveryFileAndTarget()
        ' A fresh temporary name serves as the folder for the batch.
        Dim folder As String = TempFile("")
        Directory.CreateDirectory(folder)
        WriteScf(Path.Combine(folder, "one.scf"), Trace(Seq), "3.00")
        ' two.scf holds neither target's flanks, bad.scf is plain text, and other.ab1 is not of
        ' the .scf type, so it gets no lines at all.
        WriteScf(Path.Combine(folder, "two.scf"), Trace("TTTTGGGGCCCCAAAATTTTGGGGCCCCAAAATTTTGGGGCCCC"), "2.00")
        File.WriteAllText(Path.Combine(folder, "bad.scf"), "not a trace")
        WriteAbif(Path.Combine(folder, "other.ab1"), Trace(Seq), 9)
        Using frm As New gSNP.Picture
            ' The targets are given in the same underscore form as the hunts above.
            SetField(frm, "sequence", New ArrayList From {"TAGCCATGGA_A_G_CCGTACGATC", "TTAGCCTAGC_T_G_ACGATCGTAC"})
            SetField(frm, "strFileType", ".scf")
            CallPrivate(frm, "Run_Batch", folder)
            Assert.False(CBool(GetField(frm, "bAutomatic")))
        End Using
        Dim lines() As String = File.ReadAllLines(Path.Combine(folder, "results.txt"))
        ' The lines are sorted before comparing, so the test does not depend on the order in which
        ' the batch takes the files.
        Array.Sort(lines)
        Assert.Equal({"bad.scf" & vbTab & "TAGCCATGGA_A_G_CCGTACGATC" & vbTab & "could not be read",
                      "bad.scf" & vbTab & "TTAGCCTAGC_T_G_ACGATCGTAC" & vbTab & "could not be read",
                      "one.scf" & vbTab & "TAGCCATGGA_A_G_CCGTACGATC" & vbTab & "forward" & vbTab & "AG",
                      "one.scf" & vbTab & "TTAGCCTAGC_T_G_ACGATCGTAC" & vbTab & "reverse" & vbTab & "T",
                      "two.scf" & vbTab & "TAGCCATGGA_A_G_CCGTACGATC" & vbTab & "not found",
                      "two.scf" & vbTab & "TTAGCCTAGC_T_G_ACGATCGTAC" & vbTab & "not found"}, lines)
        ' Images are named after the file and the target's 1-based place, only for targets that
        ' were found, and the batch leaves no windows open.
        Assert.True(File.Exists(Path.Combine(folder, "one_1.png")) And File.Exists(Path.Combine(folder, "one_2.png")))
        Assert.Empty(Directory.GetFiles(folder, "two_*"))
        Assert.Empty(ImageWindows())
    End Sub

    <Fact>
    Public Sub EveryDrawingCallsTheFirstBaseAndEachMixedBaseOnItsOwn()
        ' The first two called bases are mixed: A with G, then T with C.
        Using frm As gSNP.Picture = Loaded("C[AG][TC]GATCCGTACGATCGTAGCTAGGCTAACG")
            Dim called As Collection = CType(GetField(frm, "colPBase"), Collection)
            ' The Y of each point holds the character code of the call: R for A with G, Y for T
            ' with C.
            Assert.Equal(Asc("R"), CType(called("0"), Point).Y)
            Assert.Equal(Asc("Y"), CType(called("1"), Point).Y)
            ' Images of the region from scan 0 with the first base, or the first two, as the allele;
            ' strType keeps the last one's call. The 8-argument DrawPlot is the batch's.
            Dim png As String = TempFile(".png")
            CallPrivate(frm, "DrawPlot", 0, 200, "", "", "A", "G", 0)
            Assert.Equal("AG", GetField(frm, "strType"))
            CallPrivate(frm, "DrawPlot", 0, 200, "", "", "AT", "GC", 0)
            Assert.Equal("TC", GetField(frm, "strType"))
            CallPrivate(frm, "DrawPlot", 0, 200, "", "", "A", "G", 0, png)
            Assert.Equal("AG", GetField(frm, "strType"))
            CallPrivate(frm, "DrawPlot", 0, 200, "", "", "AT", "GC", 0, png)
            Assert.Equal("TC", GetField(frm, "strType"))
        End Using
    End Sub

    <Fact>
    Public Sub ResultCountsSpacesAndBaseShares()
        Dim res As New gSNP.Result With {.Ref = "AC    GT A", .Query = "CCCG"}
        ' Three non-space characters first stand in "AC    G", after four spaces; one follows it.
        Assert.Equal(4, res.Get_Spaces(3))
        Assert.Equal(1, res.Get_End_Spaces(3))
        ' Three of the four query letters are C and one is G, giving 75 and 25 percent.
        Assert.Equal(75.0F, res.Percent_C)
        Assert.Equal(25.0F, res.Percent_G)
    End Sub

    <Fact>
    Public Sub DialogAddsPicksAndRemovesTargets()
        Using dlg As New gSNP.SNP
            Dim targets As New ArrayList From {"AAAA_C_G_TTTT"}
            ' Setting Sequences fills the fields from the first target.
            dlg.Sequences = targets
            Assert.Equal("AAAA", dlg.txtStart.Text)
            dlg.txtStart.Text = "gggg"
            dlg.txtA.Text = "A" : dlg.txtB.Text = "T" : dlg.txtEnd.Text = "CCCC"
            ' A form that is not shown ignores a button's PerformClick, so the handlers are called.
            CallPrivate(dlg, "btnAdd_Click", dlg.btnAdd, EventArgs.Empty)
            ' The lowercase start is stored upper case, and a second add of the same target adds
            ' nothing; the new target ends up selected.
            CallPrivate(dlg, "btnAdd_Click", dlg.btnAdd, EventArgs.Empty)
            Assert.Equal({"AAAA_C_G_TTTT", "GGGG_A_T_CCCC"}, targets.Cast(Of String))
            Assert.Equal(1, dlg.cbSequence.SelectedIndex)
            dlg.cbSequence.SelectedIndex = 0
            ' Selecting a target fills the fields from it.
            Assert.Equal("TTTT", dlg.txtEnd.Text)
            ' Removing drops the selected target and shows the one left; removing the last one
            ' leaves the list empty and disables both batch and remove.
            CallPrivate(dlg, "btnRemove_Click", dlg.btnRemove, EventArgs.Empty)
            Assert.Equal({"GGGG_A_T_CCCC"}, targets.Cast(Of String))
            Assert.Equal("GGGG", dlg.txtStart.Text)
            CallPrivate(dlg, "btnRemove_Click", dlg.btnRemove, EventArgs.Empty)
            Assert.Empty(targets)
            Assert.False(dlg.btnBatch.Enabled Or dlg.btnRemove.Enabled)
        End Using
    End Sub
End Class
