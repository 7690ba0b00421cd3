''' <summary>
''' Provides a dialog for building a list of target sequences, each stored as one upper-case string
''' of four fields (5 prime sequence, variant A, variant B, 3 prime sequence) joined by "_". The
''' strings live in an ArrayList, and the combo box holds 1-based numbers added in step with that
''' list, so a selected index points straight at a list item and its fields are split back into the
''' four text boxes. Adding, removing, opening a file and the Sequences setter all keep the list and
''' combo in step, and the remove button, batch button and combo are enabled only while at least one
''' entry exists. Accept and a successful folder choice both close the form with Yes, and the
''' Sequences and FolderName properties expose the list and the chosen folder.
''' </summary>
Public Class SNP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set only in btnBatch_Click, and put back to Nothing there when the chosen path does not
    ''' exist.
    ''' </summary>
    Private strFolder As String
    ''' <summary>
    ''' Each item is "start_A_B_end"; the item at index i is shown as combo entry i + 1.
    ''' </summary>
    Private Sequence As New ArrayList
    Public ReadOnly Property FolderName() As String
        Get
            Return Me.strFolder
        End Get
    End Property

    Public Property Sequences() As ArrayList
        Get
            Return Me.Sequence
        End Get
        Set(ByVal pcoValue As ArrayList)
            If pcoValue Is Nothing Then Exit Property
            Me.Sequence = pcoValue

            If Me.Sequence.Count > 0 Then
                For i As Integer = 0 To pcoValue.Count - 1
                    cbSequence.Items.Add(CStr(i + 1))
                Next
            End If

            ' An Integer used as a condition converts to Boolean, so any non-zero count is True.
            If Me.Sequence.Count Then
                Me.cbSequence.SelectedIndex = 0
            End If

            If Me.Sequence.Count Then
                Me.btnRemove.Enabled = True
                Me.btnBatch.Enabled = True
                Me.cbSequence.Enabled = True
            End If
        End Set
    End Property

    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtA.TextChanged, txtB.TextChanged, txtEnd.TextChanged, txtStart.TextChanged
        Dim lcoValue As TextBox = DirectCast(sender, TextBox)
        Dim lintCaret As Integer = lcoValue.SelectionStart
        ' Upper-casing also covers pasted text, which keeps the case-sensitive duplicate checks
        ' consistent. Replacing Text moves the caret, so it is put back where the typing was.
        lcoValue.Text = lcoValue.Text.ToUpper
        lcoValue.SelectionStart = lintCaret
    End Sub

    ''' <summary>
    ''' Blocks every key whose upper-case form is in the list, which leaves A, C, G and T as the
    ''' only letters. Digits, punctuation and control keys such as Backspace are not in the list and
    ''' pass through. Typing "q" becomes "Q", is found, and Handled stops it.
    ''' </summary>
    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtA.KeyPress, txtB.KeyPress, txtEnd.KeyPress, txtStart.KeyPress
        Dim lstrNotBases As String
        Dim lintResult As Integer
        lstrNotBases = "QWERYUIOPSDFHJKLZXVBNM"
        lintResult = lstrNotBases.IndexOf(CStr(e.KeyChar).ToUpper)
        If lintResult <> -1 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Closes with the same Yes result as a successful batch, but no folder is chosen here.
    ''' </summary>
    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' The dialog's own result is not examined; whether the form closes depends only on
    ''' Directory.Exists for the selected path.
    ''' </summary>
    Private Sub btnBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBatch.Click
        Me.fbdRawData.ShowDialog()

        'Store the desired location
        Me.strFolder = Me.fbdRawData.SelectedPath

        'Check that the folder exists, then close and status the dialogresult
        If System.IO.Directory.Exists(Me.strFolder) Then
            Me.DialogResult = Windows.Forms.DialogResult.Yes
            Me.Close()
        Else
            Me.strFolder = Nothing
            MsgBox("Could not find directory.", MsgBoxStyle.Information, "No folder.")
        End If
    End Sub

    ''' <summary>
    ''' Each field is trimmed before joining, so start "ACG", A "T", B "C" and end "GGA" give
    ''' "ACG_T_C_GGA". An exact match with an existing entry returns without a message.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim lintPosition As Integer, lstrNew As String

        If Me.txtA.Text.Trim = "" Or Me.txtB.Text.Trim = "" Or Me.txtStart.Text.Trim = "" Or Me.txtEnd.Text.Trim = "" Then
            MsgBox("You must enter both sequence variants as well as 5 and 3 prime sequence", MsgBoxStyle.Information, "Error")
            Exit Sub
        End If

        lstrNew = Me.txtStart.Text.Trim & "_" & Me.txtA.Text.Trim & "_" & Me.txtB.Text.Trim & "_" & Me.txtEnd.Text.Trim
        'Check for duplicates
        For lintPosition = 0 To (Me.Sequence.Count - 1)
            If Me.Sequence.Item(lintPosition).ToString = lstrNew Then
                Exit Sub
            End If
        Next

        'Insert the item into the arraylist
        Me.Sequence.Add(lstrNew)
        ' Count after adding is the new entry's 1-based position. Selecting it fires
        ' SelectedIndexChanged, which rewrites the boxes with the trimmed values.
        Me.cbSequence.Items.Add(Me.Sequence.Count.ToString)

        'Enable controls
        Me.cbSequence.Enabled = True
        Me.cbSequence.SelectedIndex = Me.cbSequence.Items.Count - 1
        Me.btnRemove.Enabled = True
        Me.btnBatch.Enabled = True

    End Sub

    ''' <summary>
    ''' Needs a selected entry. The button is enabled only while the list has items.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim lintPosition As Integer
        lintPosition = Me.cbSequence.SelectedIndex

        'Remove the position from the ArrayList
        Me.Sequence.RemoveAt(lintPosition)
        Me.cbSequence.Items.Clear()

        'Add the items again, as there is not a remove item item ...
        For lintPosition = 0 To Me.Sequence.Count - 1
            Me.cbSequence.Items.Add(CStr(lintPosition + 1))
        Next

        Select Case Me.Sequence.Count
            Case Is = 0 'No more items in the sequence
                Me.btnBatch.Enabled = False
                Me.cbSequence.Enabled = False
                Me.btnRemove.Enabled = False
            Case Else
                'Temporary value, as to set 0, as changing the VALUE
                'does not fire the cbSequence.selectedindexChanged event
                Me.cbSequence.SelectedIndex = 0
        End Select
    End Sub

    ''' <summary>
    ''' Splits the stored string on "_" and places the parts in start, A, B and end order. Setting
    ''' Text fires TextChanged, which upper-cases the value; stored entries are already upper-case.
    ''' </summary>
    Private Sub cbSequence_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSequence.SelectedIndexChanged
        Dim lstrValue As String, lastrValue() As String
        If Me.Sequence.Count = 0 Then
            Me.txtStart.Text = ""
            Me.txtA.Text = ""
            Me.txtB.Text = ""
            Me.txtEnd.Text = ""
            Me.cbSequence.Enabled = False
            Me.btnRemove.Enabled = False
            Exit Sub
        End If
        ' The combo index works as a list index because each combo entry was added for the list
        ' item at the same position.
        lstrValue = CStr(Me.Sequence(Me.cbSequence.SelectedIndex))

        lastrValue = lstrValue.Split(CChar("_"))

        Me.txtStart.Text = lastrValue(0)
        Me.txtA.Text = lastrValue(1)
        Me.txtB.Text = lastrValue(2)
        Me.txtEnd.Text = lastrValue(3)
    End Sub

    Private Sub miOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miOpen.Click
        Dim lintPosition As Integer, lintDuplicate As Integer, lstrName As String
        Dim lstrFile As String

        ' The code treats a result of "" or "Cancel" as no file chosen.
        lstrFile = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "open target sequences", "Text file (*.txt)|*.txt")
        If (lstrFile = "" Or lstrFile = "Cancel") Then
            Exit Sub
        End If

        ' Yes replaces the list. No keeps it and merges the file's lines, skipping duplicates.
        ' Cancel stops before the file is read.
        If Me.Sequence.Count > 0 Then
            Select Case MsgBox("Do you want to clear the targets currently entered.", MsgBoxStyle.YesNoCancel, "Clear current")
                Case Is = MsgBoxResult.Yes
                    Me.Sequence = New ArrayList
                    Me.cbSequence.Items.Clear()
                Case Is = MsgBoxResult.No
                Case Is = MsgBoxResult.Cancel
                    Exit Sub
            End Select
        End If

        Try
            Dim lcoFileExpReader As IO.StreamReader

            Try
                lcoFileExpReader = New IO.StreamReader(lstrFile)
                'Do while there is something to read
                Do While lcoFileExpReader.Peek() > 0
                    lstrName = lcoFileExpReader.ReadLine()
                    ' A line that is not four fields joined by "_", such as a blank line, is no
                    ' target.
                    If lstrName.Split(CChar("_")).Length < 4 Then Continue Do

                    'Check if this sequence has previously been recorded.
                    For lintPosition = 0 To (Me.Sequence.Count - 1)
                        If Me.Sequence.Item(lintPosition).ToString = lstrName Then
                            ' The flag marks an exact string match with an existing entry. It is
                            ' reset to 0 after each duplicate line, so the next line starts clear.
                            lintDuplicate = 1
                            Exit For
                        End If
                    Next

                    'Add the new sequence and reset
                    If lintDuplicate = 0 Then
                        Me.Sequence.Add(lstrName)
                        ' As in btnAdd_Click, the new number is the entry's 1-based position.
                        Me.cbSequence.Items.Add(Me.Sequence.Count.ToString)
                    Else
                        lintDuplicate = 0
                    End If
                Loop
                lcoFileExpReader.Close()
            Catch exReadError As Exception
                MsgBox("Error reading from file." & Chr(13) & Chr(10) & exReadError.Message, MsgBoxStyle.Information, "Error")
            End Try

            ' This runs even after a read error, so the lines read before the failure are kept and
            ' shown; with no target left the controls that need one are off.
            Me.cbSequence.Enabled = Me.Sequence.Count > 0
            ' Selecting index 0 fills the text boxes from the first entry.
            If Me.Sequence.Count > 0 Then Me.cbSequence.SelectedIndex = 0
            Me.btnRemove.Enabled = Me.Sequence.Count > 0
            Me.btnBatch.Enabled = Me.Sequence.Count > 0
        Catch exReadFileDataError As Exception
            MsgBox("Could not collect data." & Chr(13) & Chr(10) & exReadFileDataError.Message, MsgBoxStyle.Information, "Error")
        End Try

    End Sub

    Private Sub miSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSaveAs.Click
        Dim lintPosition As Integer
        Dim lstrData As String

        Dim lstrFile As String

        ' The file is chosen before the empty-list check below, so with no entries the user still
        ' picks a file and only then sees the message.
        lstrFile = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Save target sequences", "Text file (*.txt)|*.txt")
        If (lstrFile = "" Or lstrFile = "Cancel") Then
            Exit Sub
        End If

        If Me.Sequence.Count = 0 Then
            MsgBox("No target sequences have been added", MsgBoxStyle.Information, "Error")
            Exit Sub
        End If

        Try
            For lintPosition = 0 To Me.Sequence.Count - 1
                ' Every entry, the last one included, is followed by CR LF. Two entries give
                ' "X_A_B_Y", CR LF, then the second entry and CR LF. That is one entry per line,
                ' the format miOpen_Click reads back.
                lstrData = lstrData & CStr(Me.Sequence(lintPosition)) & Chr(13) & Chr(10)
            Next

            Try
                Dim lcoFileExpWriter As IO.StreamWriter
                ' False means overwrite: any existing file content is replaced, not appended to.
                lcoFileExpWriter = New IO.StreamWriter(lstrFile, False)
                lcoFileExpWriter.Write(lstrData)
                lcoFileExpWriter.Close()
            Catch exWriteError As Exception
                MsgBox("Could not save to file." & Chr(13) & Chr(10) & exWriteError.Message, MsgBoxStyle.Information, "Error")
            End Try

        Catch exWriteFileDataError As Exception
            MsgBox("Could not collect data." & Chr(13) & Chr(10) & exWriteFileDataError.Message, MsgBoxStyle.Information, "Error")
        End Try

    End Sub

End Class
