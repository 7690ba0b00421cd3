''' <summary>
''' Asks the user for a file to open or save. A dismissed dialog gives "Cancel".
''' </summary>
Public Class FileAccessClass

    Public Enum FileJob
        Open = 0
        SaveAs = 1
    End Enum

    Private Shared Function Ask(ByVal Job As FileJob, ByVal Title As String, ByVal Filter As String, ByRef FilterIndex As Integer) As String
        Dim dlg As FileDialog
        If Job = FileJob.Open Then
            dlg = New OpenFileDialog()
        Else
            dlg = New SaveFileDialog()
        End If
        Try
            dlg.Title = Title
            dlg.Filter = Filter
            If dlg.ShowDialog() <> DialogResult.OK Then Return "Cancel"
            FilterIndex = dlg.FilterIndex
            Return dlg.FileName
        Finally
            dlg.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the chosen path, or "Cancel".
    ''' </summary>
    Public Shared Function FileString(ByVal Job As FileJob, ByVal Title As String, ByVal Filter As String) As String
        Return Ask(Job, Title, Filter, 0)
    End Function

    ''' <summary>
    ''' Returns the chosen filter's 1-based index (one digit) followed by the path, or "Cancel".
    ''' </summary>
    Public Shared Function FileString_filter(ByVal Job As FileJob, ByVal Title As String, ByVal Filter As String) As String
        Dim intIndex As Integer
        Dim str As String = Ask(Job, Title, Filter, intIndex)
        If str = "Cancel" Then Return str
        Return intIndex.ToString & str
    End Function

End Class
