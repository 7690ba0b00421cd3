Imports System.Drawing.Printing

Public Class DisplayTests
    ''' <summary>
    ''' Fifty-five bases repeated six times give 330 peaks and a trace of 40 + 330 × 12 + 160 = 4160
    ''' samples, long enough for the form to build more than three panel images.
    ''' </summary>
    Private Shared ReadOnly Seq As String = String.Concat(Enumerable.Repeat("ACGTTGCAAGCTTAGCCATGGATCCGTACGATCGTAGCTAGGCTAACGTTGCAGT", 6))

    ''' <summary>
    ''' Saving to BMP and encoding the bytes as Base64 turns two renderings into strings that are
    ''' equal only when the pixels are identical, so a redraw that changes the picture makes them
    ''' differ.
    ''' </summary>
    Private Shared Function Pixels(ByVal img As Image) As String
        Using ms As New IO.MemoryStream
            img.Save(ms, Imaging.ImageFormat.Bmp)
            Return Convert.ToBase64String(ms.ToArray)
        End Using
    End Function

    <Fact>
    Public Sub PanelsShowTheTraceAndPageThroughIt()
        Using frm As gSNP.Picture = Loaded(Seq)
            ' bmpImages holds the rendered strips in order, and the three panels start on the
            ' first three of them.
            Dim b() As Bitmap = CType(GetField(frm, "bmpImages"), Bitmap())
            Assert.True(b.Length > 3)
            Assert.Same(b(0), frm.P1.Image)
            Assert.Same(b(2), frm.P3.Image)
            ' A form that is not shown ignores a button's PerformClick, so the handlers are called.
            CallPrivate(frm, "btnForward_Click", frm.btnForward, EventArgs.Empty)
            Assert.Same(b(1), frm.P1.Image)
            Assert.Same(b(3), frm.P3.Image)
            ' Two steps back from b(1) still leave b(0) in the first panel, so paging back stops
            ' at the first strip.
            CallPrivate(frm, "btnBack_Click", frm.btnBack, EventArgs.Empty)
            CallPrivate(frm, "btnBack_Click", frm.btnBack, EventArgs.Empty)
            Assert.Same(b(0), frm.P1.Image)
        End Using
    End Sub

    <Fact>
    Public Sub ScaleAndMarkerRedrawThePanels()
        Using frm As gSNP.Picture = Loaded(Seq)
            Dim auto As String = Pixels(frm.P1.Image)
            ' Index 11 of the Scale box is the one the form reads as a scale of 0.1, and the
            ' change must redraw the first panel.
            frm.cboScale.SelectedIndex = 11
            Assert.Equal(0.1F, CSng(GetField(frm, "sScale")))
            Dim tenth As String = Pixels(frm.P1.Image)
            Assert.NotEqual(auto, tenth)
            ' Choosing no marker unchecks the scan marker, so the marker items act as one choice,
            ' and the redraw changes the pixels.
            frm.miNone.PerformClick()
            Assert.True(frm.miNone.Checked)
            Assert.False(frm.miScan.Checked)
            Assert.NotEqual(tenth, Pixels(frm.P1.Image))
        End Using
    End Sub

    <Fact>
    Public Sub PeakHeightStatisticsCountEachBase()
        Using frm As gSNP.Picture = Loaded(Seq)
            Dim called As String = Sequence(frm)
            ' Removing every A from the called sequence and subtracting the lengths counts its A
            ' calls, which iCountA must match; the G average must fall within the 1000-high peaks
            ' that Trace writes.
            Assert.Equal(called.Length - called.Replace("A", "").Length, CInt(GetField(frm, "iCountA")))
            Assert.InRange(CLng(GetField(frm, "lngAveG")), 1L, 1000L)
            Assert.True(CLng(GetField(frm, "lT")) >= CLng(GetField(frm, "lngAveT")))
        End Using
    End Sub

    <Fact>
    Public Sub VisualDrawsTheAverageLines()
        Using frm As gSNP.Picture = Loaded(Seq)
            Dim plain As String = Pixels(frm.P1.Image)
            frm.miVisualStats.PerformClick()
            Assert.True(frm.miVisualStats.Checked)
            Assert.NotEqual(plain, Pixels(frm.P1.Image))
            ' A second click unchecks the item, and the panel must come back pixel for pixel, so
            ' the average lines leave nothing behind.
            frm.miVisualStats.PerformClick()
            Assert.Equal(plain, Pixels(frm.P1.Image))
        End Using
    End Sub

    <Fact>
    Public Sub ResizeLaysOutAndRedrawsAtTheNewWidth()
        Using frm As gSNP.Picture = Loaded(Seq)
            frm.WindowState = FormWindowState.Normal
            frm.Size = New Size(900, 600)
            ' The resize timer's handler is called directly; it must turn the timer off, size each
            ' panel's image to its panel, and give each of the three panels a third of the height
            ' above the Scale box less 32.
            CallPrivate(frm, "tResize_Tick", frm.tResize, EventArgs.Empty)
            Assert.False(frm.tResize.Enabled)
            Assert.Equal(frm.P1.Width, frm.P1.Image.Width)
            Assert.Equal(frm.P1.Height, frm.P1.Image.Height)
            Assert.Equal(CInt((frm.cboScale.Top - 32) / 3), frm.P1.Height)
        End Using
    End Sub

    <Fact>
    Public Sub PageOrientationSetsTheSettingsOfPrintAndPreview()
        Using frm As New gSNP.Picture
            frm.miLandscape.PerformClick()
            Assert.True(frm.miLandscape.Checked)
            Assert.False(frm.miPortrait.Checked)
            Assert.True(CType(GetField(frm, "psObj"), PageSettings).Landscape)
            frm.miPortrait.PerformClick()
            Assert.False(frm.miLandscape.Checked)
            Assert.False(CType(GetField(frm, "psObj"), PageSettings).Landscape)
        End Using
    End Sub

    <Fact>
    Public Sub PrintRendersThePagesOfTheTrace()
        Using frm As gSNP.Picture = Loaded(Seq & Seq)
            CallPrivate(frm, "New_Document")
            Dim pd As PrintDocument = CType(GetField(frm, "pd"), PrintDocument)
            Dim preview As New PreviewPrintController
            pd.PrintController = preview
            pd.Print()
            Dim pages() As PreviewPageInfo = preview.GetPreviewPageInfo()
            Assert.True(pages.Length > 1)
            ' Previewing renders each page to an image instead of a printer, and intPage must end
            ' equal to the number of pages rendered.
            Assert.Equal(pages.Length, CInt(GetField(frm, "intPage")))
            ' The first called base gets its black letter 90 above the first panel's baseline, at
            ' its scan plus the 50 margin; the traces there are blue, green or red.
            Dim page As Bitmap = CType(pages(0).Image, Bitmap)
            ' The search covers 8 pixels from that x and rows 76 to 87, looking for any pixel
            ' whose three channels are all below 100.
            Dim x As Integer = 50 + CType(CType(GetField(frm, "colPBase"), Collection)("0"), Point).X
            Assert.Contains(Enumerable.Range(x, 8).SelectMany(Function(px) Enumerable.Range(76, 12).Select(Function(py) page.GetPixel(px, py))),
                            Function(c) c.R < 100 And c.G < 100 And c.B < 100)
        End Using
    End Sub
End Class
