''' <summary>
''' Saves the picture shown in picSnp as a BMP file whenever any mouse button is pressed on it.
''' </summary>
Public Class SNPImage

    Private Sub picSnp_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSnp.MouseDown

        Dim SaveFile As String = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Save image as?", "BMP file (*.bmp)|*.bmp")
        ' An empty result or "Cancel" means no file was chosen, so nothing is saved.
        If SaveFile = "" Or SaveFile = "Cancel" Then Exit Sub

        CType(sender, PictureBox).Image.Save(SaveFile, Imaging.ImageFormat.Bmp)

    End Sub

End Class
