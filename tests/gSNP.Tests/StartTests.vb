<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Parallel runs are turned off for the whole assembly, so tests in every class run one at a time
''' and the windows found through Application.OpenForms belong to the running test.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FormsStartWithTheirIcons()
        Using frm As New gSNP.Picture, dlg As New gSNP.SNP, img As New gSNP.SNPImage
            Assert.NotNull(frm.Icon)
            Assert.NotNull(frm.PrintPreviewDialog.Icon)
            Assert.NotNull(dlg.Icon)
            Assert.NotNull(img.Icon)
            Assert.Equal("SNP analysis", frm.Text)
            ' The three panels stand one above the other, above the Scale box.
            Assert.True(frm.P1.Bottom < frm.P2.Top AndAlso frm.P2.Bottom < frm.P3.Top AndAlso frm.P3.Bottom < frm.cboScale.Top)
        End Using
    End Sub
End Class
