' Shows a loaded sequencing trace as three stacked picture panels that page through bmpImages, and
' connects the menus to opening, printing, redrawing and SNP searches. Most handlers do nothing
' unless ImageArray's second dimension has an upper bound of at least 100, which the code treats
' as a loaded trace. With nucleotide selection on, a click on a panel builds a target from the
' bases around it. SNP_Hunt then looks for that target's flanks in the called sequence on either
' strand and draws the region with DrawPlot. A batch run repeats the search for every stored
' target over every file of one kind in a folder. Print and preview share a PrintDocument that
' New_Document rebuilds, and a group of page counters is reset after each job.
Partial Public Class Picture

    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Picture))
        Me.P1 = New System.Windows.Forms.PictureBox()
        Me.P2 = New System.Windows.Forms.PictureBox()
        Me.P3 = New System.Windows.Forms.PictureBox()
        Me.cboScale = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.miFile = New System.Windows.Forms.MenuItem()
        Me.miOpen = New System.Windows.Forms.MenuItem()
        Me.miPrint = New System.Windows.Forms.MenuItem()
        Me.miPrintP = New System.Windows.Forms.MenuItem()
        Me.miPageOri = New System.Windows.Forms.MenuItem()
        Me.miLandscape = New System.Windows.Forms.MenuItem()
        Me.miPortrait = New System.Windows.Forms.MenuItem()
        Me.miClose = New System.Windows.Forms.MenuItem()
        Me.miView = New System.Windows.Forms.MenuItem()
        Me.miLookFor = New System.Windows.Forms.MenuItem()
        Me.miRedraw = New System.Windows.Forms.MenuItem()
        Me.miMarker = New System.Windows.Forms.MenuItem()
        Me.miNone = New System.Windows.Forms.MenuItem()
        Me.miScan = New System.Windows.Forms.MenuItem()
        Me.miBase = New System.Windows.Forms.MenuItem()
        Me.miBaseCalling = New System.Windows.Forms.MenuItem()
        Me.mmPeakHeights = New System.Windows.Forms.MenuItem()
        Me.miStats = New System.Windows.Forms.MenuItem()
        Me.miVisualStats = New System.Windows.Forms.MenuItem()
        Me.miPSVanalysis = New System.Windows.Forms.MenuItem()
        Me.miSelectV = New System.Windows.Forms.MenuItem()
        Me.miSNP = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.PrintPreviewDialog = New System.Windows.Forms.PrintPreviewDialog()
        Me.PrintDialog = New System.Windows.Forms.PrintDialog()
        Me.ps = New System.Windows.Forms.PageSetupDialog()
        Me.tResize = New System.Windows.Forms.Timer(Me.components)
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnForward = New System.Windows.Forms.Button()
        CType(Me.P1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.P2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.P3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'P1
        '
        Me.P1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.P1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.P1.Location = New System.Drawing.Point(8, 8)
        Me.P1.Name = "P1"
        Me.P1.Size = New System.Drawing.Size(746, 96)
        Me.P1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.P1.TabIndex = 1
        Me.P1.TabStop = False
        Me.P1.Tag = "0"
        '
        'P2
        '
        Me.P2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.P2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.P2.Location = New System.Drawing.Point(8, 101)
        Me.P2.Name = "P2"
        Me.P2.Size = New System.Drawing.Size(746, 96)
        Me.P2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.P2.TabIndex = 2
        Me.P2.TabStop = False
        Me.P2.Tag = "1"
        '
        'P3
        '
        Me.P3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.P3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.P3.Location = New System.Drawing.Point(8, 195)
        Me.P3.Name = "P3"
        Me.P3.Size = New System.Drawing.Size(746, 96)
        Me.P3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.P3.TabIndex = 3
        Me.P3.TabStop = False
        Me.P3.Tag = "2"
        '
        'cboScale
        '
        Me.cboScale.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScale.Items.AddRange(New Object() {"Auto", "10X", "7X", "5X", "3X", "2X", "1X", "1/2X", "1/3X", "1/5X", "1/7X", "1/10X", "1/20x", "1/50x"})
        Me.cboScale.Location = New System.Drawing.Point(655, 346)
        Me.cboScale.Name = "cboScale"
        Me.cboScale.Size = New System.Drawing.Size(64, 21)
        Me.cboScale.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(609, 343)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 24)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Scale"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miFile, Me.miView, Me.miPSVanalysis, Me.MenuItem7})
        '
        'miFile
        '
        Me.miFile.Index = 0
        Me.miFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miOpen, Me.miPrint, Me.miPrintP, Me.miPageOri, Me.miClose})
        Me.miFile.Text = "&File"
        '
        'miOpen
        '
        Me.miOpen.Index = 0
        Me.miOpen.Text = "&Open..."
        '
        'miPrint
        '
        Me.miPrint.Index = 1
        Me.miPrint.Text = "Print..."
        '
        'miPrintP
        '
        Me.miPrintP.Index = 2
        Me.miPrintP.Text = "&Print preview..."
        '
        'miPageOri
        '
        Me.miPageOri.Index = 3
        Me.miPageOri.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miLandscape, Me.miPortrait})
        Me.miPageOri.Text = "Page orientation"
        '
        'miLandscape
        '
        Me.miLandscape.Index = 0
        Me.miLandscape.Text = "Landscape"
        '
        'miPortrait
        '
        Me.miPortrait.Checked = True
        Me.miPortrait.Index = 1
        Me.miPortrait.Text = "Portrait"
        '
        'miClose
        '
        Me.miClose.Index = 4
        Me.miClose.Text = "Close"
        '
        'miView
        '
        Me.miView.Index = 1
        Me.miView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miLookFor, Me.miRedraw, Me.miMarker, Me.miBaseCalling, Me.mmPeakHeights})
        Me.miView.Text = "&Options"
        '
        'miLookFor
        '
        Me.miLookFor.Index = 0
        Me.miLookFor.Text = "Check for SNPs"
        Me.miLookFor.Visible = False
        '
        'miRedraw
        '
        Me.miRedraw.Index = 1
        Me.miRedraw.Text = "&Redraw"
        Me.miRedraw.Visible = False
        '
        'miMarker
        '
        Me.miMarker.Index = 2
        Me.miMarker.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miNone, Me.miScan, Me.miBase})
        Me.miMarker.Text = "Marker"
        '
        'miNone
        '
        Me.miNone.Index = 0
        Me.miNone.Text = "None"
        '
        'miScan
        '
        Me.miScan.Checked = True
        Me.miScan.Index = 1
        Me.miScan.Text = "Scan number"
        '
        'miBase
        '
        Me.miBase.Index = 2
        Me.miBase.Text = "Base number"
        '
        'miBaseCalling
        '
        Me.miBaseCalling.Index = 3
        Me.miBaseCalling.Text = "Manuelly set base calling cut off"
        Me.miBaseCalling.Visible = False
        '
        'mmPeakHeights
        '
        Me.mmPeakHeights.Index = 4
        Me.mmPeakHeights.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miStats, Me.miVisualStats})
        Me.mmPeakHeights.Text = "Peak heights"
        '
        'miStats
        '
        Me.miStats.Index = 0
        Me.miStats.Text = "Text"
        '
        'miVisualStats
        '
        Me.miVisualStats.Index = 1
        Me.miVisualStats.Text = "Visual"
        '
        'miPSVanalysis
        '
        Me.miPSVanalysis.Index = 2
        Me.miPSVanalysis.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miSelectV, Me.miSNP})
        Me.miPSVanalysis.Text = "SNP analysis"
        '
        'miSelectV
        '
        Me.miSelectV.Index = 0
        Me.miSelectV.Text = "Select nucleotide..."
        '
        'miSNP
        '
        Me.miSNP.Index = 1
        Me.miSNP.Text = "Screen files..."
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 3
        Me.MenuItem7.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem9})
        Me.MenuItem7.Text = "Help"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 0
        Me.MenuItem9.Text = "Written By Dr J. Smith (jsmith@university.example)"
        '
        'PrintPreviewDialog
        '
        Me.PrintPreviewDialog.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog.Enabled = True
        Me.PrintPreviewDialog.Icon = CType(resources.GetObject("PrintPreviewDialog.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog.Name = "PrintPreviewDialog"
        Me.PrintPreviewDialog.Visible = False
        '
        'PrintDialog
        '
        Me.PrintDialog.AllowPrintToFile = False
        Me.PrintDialog.AllowSelection = True
        '
        'tResize
        '
        Me.tResize.Interval = 500
        '
        'btnBack
        '
        Me.btnBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBack.Location = New System.Drawing.Point(8, 344)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(29, 23)
        Me.btnBack.TabIndex = 11
        Me.btnBack.Text = "<"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnForward
        '
        Me.btnForward.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnForward.Location = New System.Drawing.Point(725, 344)
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(29, 23)
        Me.btnForward.TabIndex = 12
        Me.btnForward.Text = ">"
        Me.btnForward.UseVisualStyleBackColor = True
        '
        'Picture
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(770, 374)
        Me.Controls.Add(Me.btnForward)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboScale)
        Me.Controls.Add(Me.P3)
        Me.Controls.Add(Me.P2)
        Me.Controls.Add(Me.P1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(778, 408)
        Me.Name = "Picture"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "SNP analysis"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.P1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.P2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.P3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Private Sub Picture_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub
    Private Sub Picture_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The zone is worked out from the application folder. Internet, Intranet, NoZone and
        ' Untrusted each get a warning, and any other zone gets none. Both sides of each
        ' comparison are upper-cased, so case does not matter.
        Dim zoneId As System.Security.Policy.Zone = System.Security.Policy.Zone.CreateFromUrl(My.Application.Info.DirectoryPath)
        Dim secZone As String = zoneId.SecurityZone.ToString.ToUpper
        If secZone = "Internet".ToUpper OrElse secZone = "Intranet".ToUpper Then
            MsgBox("The programme is running from the " & zoneId.SecurityZone.ToString & "." & vbCrLf & "Depending on your computer settings the programme may not be able to open and/or save files or use a printer." & vbCrLf & "If the programme does not respond when you try to open or save a file move the programme file to your desktop and retry.", MsgBoxStyle.Information, "Untrusted site")
        ElseIf secZone = "NoZone".ToUpper Then
            MsgBox("The programme cann't workout where it is running from." & vbCrLf & "Depending on your computer settings the programme may not be able to open and/or save files or use a printer." & vbCrLf & "If the programme does not respond when you try to open or save a file move the programme file to your desktop and retry.", MsgBoxStyle.Information, "Untrusted site")
        ElseIf secZone = "Untrusted".ToUpper Then
            MsgBox("The programme is running from an Untrusted zone." & vbCrLf & "Depending on your computer settings the programme may not be able to open and/or save files or use a printer." & vbCrLf & "If the programme does not respond when you try to open or save a file move the programme file to your desktop and retry.", MsgBoxStyle.Information, "Untrusted site")
        End If

        ' The preview needs a document wired to pb_Print before any print job runs; New_Document
        ' replaces this one for each job.
        pd = New System.Drawing.Printing.PrintDocument()
        AddHandler pd.PrintPage, AddressOf pb_Print
        Preview.Document = pd
        ' Setting the index raises SelectedIndexChanged, which sets sScale and redraws if data is
        ' loaded.
        cboScale.SelectedIndex = 0
        ' The starting size is recorded so that tResize_Tick can skip a relayout when the size
        ' ends up unchanged.
        fSize = Me.Size
    End Sub
    Private Sub cboScale_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboScale.SelectedIndexChanged
        ' Get_Scale runs before the data check. It skips itself when no trace is loaded, so sScale
        ' then keeps its previous value.
        Get_Scale()
        Try
            ' The form is disabled while it redraws. The Finally block runs even on the early Exit
            ' Sub, so the form is always enabled again.
            Me.Enabled = False
            If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            DrawPlot(-1, -1)
        Catch ex As System.Exception
            MsgBox("Could not redraw the trace." & vbCrLf & ex.Message, MsgBoxStyle.Information, "Error")
        Finally
            Me.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Maps the combo index to the sScale multiplier, with index 0 ("Auto") giving 0. The thirds
    ''' and sevenths are rounded: "1/3X" gives 0.333 and "1/7X" gives 0.143.
    ''' </summary>
    Private Sub Get_Scale()
        If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        With Me.cboScale
            Select Case .SelectedIndex
                Case 0 : sScale = 0
                Case 1 : sScale = 10
                Case 2 : sScale = 7
                Case 3 : sScale = 5
                Case 4 : sScale = 3
                Case 5 : sScale = 2
                Case 6 : sScale = 1
                Case 7 : sScale = 1 / 2
                Case 8 : sScale = 0.333
                Case 9 : sScale = 1 / 5
                Case 10 : sScale = 0.143
                Case 11 : sScale = 1 / 10
                Case 12 : sScale = 1 / 20
                Case 13 : sScale = 1 / 50
            End Select
        End With
    End Sub
    Private Sub miOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miOpen.Click
        Dim intC As Integer
        ' The returned string carries a one-character code followed by the path. The code is
        ' compared with "4" below, and the fourth filter entry is the raw ABI one.
        Dim str As String = FileAccessClass.FileString_filter(FileAccessClass.FileJob.Open, "Open data file.", "All sequence files. (*.ab1;*.abd;*.esd;*.rsd;*.scf)|*.rsd;*.ab1;*.scf;*.abd;*.esd|Staden file (*.scf)|*.scf|Processed ABI file data (*.ab1)|*.ab1|Raw ABI file data (*.ab1)|*.ab1|Processed megabase file (*.abd;*.esd)|*.abd;*.esd|Raw MegaBace file. (*.rsd)|*.rsd")
        Dim strF As String = str.Substring(0, 1)
        str = str.Substring(1)
        ' Nothing changes unless the remaining text names an existing file.
        If System.IO.File.Exists(str) = False Then Exit Sub
        strDataFile = str
        Get_Scale()
        bRef = False
        ' The opener is chosen from the last three characters, lower-cased. "abd" goes through
        ' ABIOpen like processed ab1 files. Any other extension leaves intC at 0. These calls pass
        ' False, where Run_Batch passes True.
        If str.Substring(str.Length - 3, 3).ToLower = "rsd" Then
            intC = OpenFile(str, False)

        ElseIf str.Substring(str.Length - 3, 3).ToLower = "ab1" Then
            If strF = "4" Then
                intC = ABIRawOpen(str, False)
            Else
                intC = ABIOpen(str, False)
            End If
        ElseIf str.Substring(str.Length - 3, 3).ToLower = "scf" Then
            intC = SCFOpen(str, False)
        ElseIf str.Substring(str.Length - 3, 3).ToLower = "esd" Then
            intC = ESDOpen(str, False)
        ElseIf str.Substring(str.Length - 3, 3).ToLower = "abd" Then
            intC = ABIOpen(str, False)
        End If


        ' A return of 1 counts as success, as in Run_Batch. A good open turns nucleotide selection
        ' off, so a click on the new trace does not start a hunt until it is chosen again.
        If intC = 1 Then
            miSelectV.Checked = False
            bVariant = False
        End If
    End Sub
    Private Sub miClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miClose.Click
        Me.Close()
    End Sub

    Private Sub miRedraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRedraw.Click
        If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        DrawPlot(-1, -1)
    End Sub

    Private Sub Pic_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles P1.MouseUp, P2.MouseUp, P3.MouseUp
        Dim p As PictureBox = CType(sender, PictureBox)
        Dim j, iImage, k As Integer
        If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        Dim bStart As Boolean, strAt As String, strBt As String
        ' Clicks act only while "Select nucleotide..." is checked.
        If bVariant Then
            Try
                ' Half the bitmap width is the number of scans one panel spans at two pixels per
                ' scan.
                Dim PicWidth As Integer = bmpImages(0).Width \ 2
                iImage = PicImage + CInt(p.Tag)
                ' Two pixels per scan: with bmpImages(0).Width 1000, PicImage 2 and a click at X 200
                ' on P2 (Tag 1), iScan = 100 + 500 * 3 = 1600.
                Dim iScan As Integer = (e.X \ 2) + (PicWidth * iImage)
                Dim sb As New System.Text.StringBuilder
                ' The scan must lie strictly between 0 and the last scan index.
                If iScan < ImageArray.GetUpperBound(1) And iScan > 0 Then
                    ' Every base is appended to sb from its character code, so sb ends up holding
                    ' the whole called sequence, and j counts bases from 1.
                    For Each a As BasePair In colProb
                        j += 1
                        sb.Append(Chr(a.Y))

                        ' A base matches when within 5 scans either side of iScan. The letters come
                        ' from the first match, but k keeps the 1-based position of the last
                        ' match.
                        If a.X + 5 > iScan And a.X - 5 < iScan Then
                            k = j
                            If bStart = False Then
                                strAt = Chr(a.Y)
                                ' Second-peak indexes 0 to 3 map to T, G, C and A. Any other index
                                ' makes the alternative the same as the called base.
                                Select Case a.SecondPeakIndex
                                    Case 0
                                        strBt = "T"
                                    Case 1
                                        strBt = "G"
                                    Case 2
                                        strBt = "C"
                                    Case 3
                                        strBt = "A"
                                    Case Else
                                        strBt = strAt
                                End Select

                            End If
                            bStart = True
                        End If

                    Next
                    ' The position is 1-based, so the base sits at sb index k-1. With k = 15,
                    ' strStart is indexes 4 to 13 and strEnd is indexes 15 to 24. The bounds
                    ' guarantee 10 bases on each side, and k = 0 (no base near the click) also
                    ' lands in the message branch.
                    If k > 10 And k < sb.Length - 10 Then
                        strStart = sb.ToString.Substring(k - 11, 10)
                        strEnd = sb.ToString.Substring(k, 10)
                    Else
                        MsgBox("Did not find a nucleotide near the cursor that is flanked by 10 bases", MsgBoxStyle.Information, "No nucleotide")
                        Exit Sub
                    End If
                    ' The target is handed to SNP_Hunt through the shared fields strStart, strA,
                    ' strB and strEnd.
                    strA = strAt
                    strB = strBt
                    SNP_Hunt()

                Else
                    MsgBox("This region contains no scan data", MsgBoxStyle.Information, "No data")
                End If
            Catch ex As System.Exception
                MsgBox("Could not show the nucleotide." & vbCrLf & ex.Message, MsgBoxStyle.Information, "Error")
            End Try
        End If
    End Sub
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        LastPic()
    End Sub
    Private Sub btnForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForward.Click
        NextPic()
    End Sub
    Private Sub NextPic()
        Try
            If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            ' Only advance while the third panel, bmpImages(PicImage + 2), has not yet reached the
            ' last image, so all three panels always index inside bmpImages.
            If PicImage + 1 + 1 <> bmpImages.GetUpperBound(0) Then
                ' All three panels shift together, so they always show consecutive images.
                PicImage += 1
                P1.Image = bmpImages(PicImage)
                P2.Image = bmpImages(PicImage + 1)
                P3.Image = bmpImages(PicImage + 2)
            End If
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Moves back one image unless the first panel already shows image 0.
    ''' </summary>
    Private Sub LastPic()
        Try
            If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            If PicImage <> 0 Then
                PicImage -= 1
                P1.Image = bmpImages(PicImage)
                P2.Image = bmpImages(PicImage + 1)
                P3.Image = bmpImages(PicImage + 2)
            End If
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' With clip False, it returns one letter per base: the BPHeterLetter of each colProb entry, or
    ''' the character of each colPBase point for text data. With clip True on non-text data, it
    ''' trims both ends to the first and last A, C, G or T found in the BpnLetter string. It keeps
    ''' the BPHeterLetter letters over that span and returns "" when fewer than 70% of them are not
    ''' N. For example, 35 N in 100 leaves 65, which is below 70, so the result is empty.
    ''' </summary>
    Private Function Get_Sequence(ByVal clip As Boolean) As String
        Dim intLastX As Integer
        Dim A As BasePair
        Dim pB As Point
        Dim strSeq, strSeq2 As String
        Dim i, j As Integer
        strSeq = ""
        strSeq2 = ""
        Try
            If clip Then
                If Current_type <> Seq_Type.txt Then
                    'This is some sort of ABI file
                    For i = 0 To colPBase.Count - 1
                        A = CType(colProb(i.ToString), BasePair)
                        strSeq = strSeq & A.BpnLetter
                        strSeq2 = strSeq2 & A.BPHeterLetter
                    Next i
                    'Get the index of a good base in the sequence.
                    Dim chArray As Char() = {"A"c, "C"c, "G"c, "T"c}
                    ' The trim positions come from the BpnLetter string but are applied to both
                    ' strings, so strSeq2 must be the same length.
                    j = strSeq.IndexOfAny(chArray)
                    If j <> -1 Then
                        'A substring from the first data character found in stringvalue.
                        strSeq = strSeq.Substring(j)
                        strSeq2 = strSeq2.Substring(j)
                        'Find last good character in sequence.
                        j = strSeq.LastIndexOfAny(chArray) + 1
                        'Get good data
                        strSeq = strSeq.Substring(0, j)
                        strSeq2 = strSeq2.Substring(0, j)
                        'Substitute the bases with the new bases if there are any
                        strSeq = strSeq2
                    Else
                        'Else sequence is empty
                        strSeq = ""
                    End If
                    'Get the number of good bases in the sequence.
                    j = strSeq.Replace("N", "").Length
                    'Check that there are enough good bases
                    If j < (strSeq.Length * 0.7) Then
                        strSeq = ""
                    End If
                Else
                    'Is text file
                    j = CInt((colPBase.Count - 1) / 2)
                    For i = j To 0 Step -1
                        pB = CType(colPBase(i.ToString), Point)
                        ' intLastX starts at 0, so the middle point itself always passes this
                        ' test.
                        If (intLastX - pB.X) > 25 Then Exit For
                        intLastX = pB.X
                        strSeq = Chr(pB.Y) & strSeq
                    Next i
                    ' A very large start value means the first point after the middle always
                    ' passes.
                    intLastX = 100000000
                    For i = j + 1 To colPBase.Count - 1
                        pB = CType(colPBase(i.ToString), Point)
                        If (pB.X - intLastX) > 25 Then Exit For
                        intLastX = pB.X
                        strSeq = strSeq & Chr(pB.Y)
                    Next i
                End If
            Else
                'clip = False
                If Current_type <> Seq_Type.txt Then
                    For i = 0 To colPBase.Count - 1
                        A = CType(colProb(i.ToString), BasePair)
                        strSeq = strSeq & A.BPHeterLetter
                    Next i
                Else
                    For i = 0 To colPBase.Count - 1
                        pB = CType(colPBase(i.ToString), Point)
                        strSeq = strSeq & Chr(pB.Y)
                    Next i
                End If
            End If
        Catch ex As System.Exception
            ' A failure returns "", the same as a rejected sequence.
            Return ""
        End Try
        Return strSeq
    End Function
    ''' <summary>
    ''' The clicked marker item is checked and its siblings are cleared, and the trace is redrawn so
    ''' the chosen marker appears. The Finally block enables the form again after an early exit.
    ''' </summary>
    Private Sub Mark_Type(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miNone.Click, miScan.Click, miBase.Click
        Dim m As MenuItem = CType(sender, MenuItem)
        Dim mm As MenuItem
        For Each mm In m.Parent.MenuItems
            mm.Checked = False
        Next
        m.Checked = True
        Try
            Me.Enabled = False
            If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            DrawPlot(-1, -1)
        Catch ex As System.Exception
        Finally
            Me.Enabled = True
        End Try
    End Sub
    Private Sub miPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPrint.Click
        Try
            If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            ' A fresh document is built first, so bFirstPage is True and the margins are set
            ' before printing starts.
            New_Document()
            Me.PrintDialog.Document = pd
            If Me.PrintDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                pd.Print()
            ElseIf Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
                ' Only a machine with no printer loses the print menus; a cancelled dialog keeps them.
                Me.miPrint.Enabled = False
                Me.miPrintP.Enabled = False
                Me.miPageOri.Enabled = False
            End If
        Catch ex As System.Exception
            MsgBox("Could not print." & vbCrLf & ex.Message, MsgBoxStyle.Information, "Error")
        Finally
            ' The page-tracking fields used by pb_Print are cleared after every job, whether it
            ' printed, was cancelled or failed. bFirstPage is set to True again only by
            ' New_Document.
            intStartp = 0 : intEndp = 0 : intScansPerPanelp = 0 : intPanelsPerPagep = 0 : intScanTick = 0 : intBaseTick = 0 : bFirstPage = False : intPage = 0
        End Try
    End Sub


    ''' <summary>
    ''' Makes the document that print and print preview render with pb_Print.
    ''' </summary>
    Private Sub New_Document()
        bFirstPage = True
        pd = New System.Drawing.Printing.PrintDocument()
        AddHandler pd.PrintPage, AddressOf pb_Print
        ' Margins are in hundredths of an inch, so 50 gives half an inch on each side. psObj also
        ' carries the orientation chosen in Page_Orientation.
        psObj.Margins = New System.Drawing.Printing.Margins(50, 50, 50, 50)
        pd.DefaultPageSettings = psObj
    End Sub
    Private Sub miPrintP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPrintP.Click
        Try
            If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            New_Document()
            ' The preview gets the new document before it is shown, so it renders with the current
            ' settings.
            Preview.Document = pd
            Preview.ShowDialog()
        Catch ex As System.Exception
            MsgBox("Could not print." & vbCrLf & ex.Message, MsgBoxStyle.Information, "Error")
        Finally
            intStartp = 0 : intEndp = 0 : intScansPerPanelp = 0 : intPanelsPerPagep = 0 : intScanTick = 0 : intBaseTick = 0 : bFirstPage = False : intPage = 0
        End Try
    End Sub
    ''' <summary>
    ''' Checks the chosen orientation item and clears its sibling. The value is stored in psObj and
    ''' takes effect for the next document New_Document builds.
    ''' </summary>
    Private Sub Page_Orientation(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miLandscape.Click, miPortrait.Click
        Dim m As MenuItem = CType(sender, MenuItem)
        Dim mm As MenuItem
        For Each mm In m.Parent.MenuItems
            mm.Checked = False
        Next
        m.Checked = True
        psObj.Landscape = miLandscape.Checked
    End Sub
    Private Sub Picture_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The panels are laid out again once the size has stopped changing for tResize's interval.
        tResize.Stop()
        ' Restarting the timer on every Resize means only the last change in a burst triggers a
        ' relayout.
        tResize.Start()
    End Sub
    Private Sub tResize_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tResize.Tick
        tResize.Stop()
        ' Dragging back to the previous size ends here without any work.
        If Me.Size = fSize Then Exit Sub
        fSize = Me.Size
        ' Panels are laid out even when no trace is loaded; only the redraw depends on data.
        Layout_Panels()
        If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        DrawPlot(-1, -1)
    End Sub
    Private Sub miStats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miStats.Click
        If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        ' Builds one line for each of A, C, G and T from the peak statistics fields.
        MsgBox(Peak_Line("A", iCountA, lngAveA, sA, lA) & Peak_Line("C", iCountC, lngAveC, sC, lC) & _
               Peak_Line("G", iCountG, lngAveG, sG, lG) & Peak_Line("T", iCountT, lngAveT, sT, lT), MsgBoxStyle.Information, "Peak heights")
    End Sub
    Private Shared Function Peak_Line(ByVal strBase As String, ByVal iCount As Integer, ByVal lngAve As Long, ByVal s As Single, ByVal l As Long) As String
        ' For example, ("A", 120, 850, 42.37, 1700) gives "A: 120 peaks, average height 850,
        ' spread 42.4, limit 1700" followed by a line break.
        Return strBase & ": " & iCount & " peaks, average height " & lngAve & ", spread " & Format(s, "0.0") & ", limit " & l & vbCrLf
    End Function
    Private Sub miVisualStats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miVisualStats.Click
        miVisualStats.Checked = Not miVisualStats.Checked
        ' The flag is stored even with no trace loaded, so the next drawing uses it.
        bDraw_Average = miVisualStats.Checked
        If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        DrawPlot(-1, -1)
    End Sub
    Private Sub miBaseCalling_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBaseCalling.Click
        If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
        Dim str As String = InputBox("Peak height a base call must pass:", "Base calling cut off", iCutOff.ToString)
        ' A cancelled or non-numeric entry leaves iCutOff unchanged. CInt rounds a decimal entry
        ' to a whole number.
        If Not IsNumeric(str) Then Exit Sub
        iCutOff = CInt(str)
        ' The loaded data is processed again with the new cut off.
        Read_data(ImageArray, False)
    End Sub
    Private Sub miSelectV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSelectV.Click
        miSelectV.Checked = Not miSelectV.Checked
        ' This mode lets Pic_MouseUp build a target from a clicked base.
        bVariant = miSelectV.Checked
    End Sub
    Private Sub miSNP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSNP.Click
        ' The target list is shared with the SNP dialog, which may edit it. Only a Yes result
        ' stores the list back and acts on it.
        If sequence Is Nothing Then sequence = New ArrayList
        Dim frm As New SNP
        frm.Sequences = sequence
        If frm.ShowDialog() <> Windows.Forms.DialogResult.Yes Then Exit Sub
        sequence = frm.Sequences
        ' With no folder chosen, each target is searched in the trace already open. Otherwise the
        ' whole folder is screened.
        If frm.FolderName Is Nothing Then
            If Me.ImageArray.GetUpperBound(1) < 100 Then Exit Sub
            For Each str As String In sequence
                Split_Target(str)
                SNP_Hunt()
            Next
        Else
            ' strFileType keeps its previous value if none of these options is checked.
            If frm.rboSCF.Checked Then strFileType = ".scf"
            If frm.rboABI.Checked Then strFileType = ".ab1"
            If frm.rboABD.Checked Then strFileType = ".abd"
            If frm.rboRSD.Checked Then strFileType = ".rsd"
            Run_Batch(frm.FolderName)
        End If
    End Sub
    ''' <summary>
    ''' Splits a target stored as "5'_A_B_3'" into strStart, strA, strB and strEnd.
    ''' </summary>
    Private Sub Split_Target(ByVal str As String)
        ' The string needs at least four underscore-separated parts, or indexing throws. For
        ' example, "ACGTACGTAC_A_G_TTGCAAGGCT" gives strStart ACGTACGTAC, strA A, strB G and
        ' strEnd TTGCAAGGCT.
        Dim arr() As String = str.Split("_"c)
        strStart = arr(0)
        strA = arr(1)
        strB = arr(2)
        strEnd = arr(3)
    End Sub
    ''' <summary>
    ''' Opens every file of the kind strFileType in the folder without drawing and hunts every
    ''' target in it, writing one tab-separated line per file and target to results.txt and one
    ''' image per found target into the folder.
    ''' </summary>
    Private Sub Run_Batch(ByVal strFolder As String)
        Dim intC, t As Integer
        Dim res As Result
        Dim strName As String
        ' Only files ending in the chosen extension are matched.
        strFileNames = System.IO.Directory.GetFiles(strFolder, "*" & strFileType)
        ' Any existing results.txt is overwritten, not appended to.
        Dim sw As New System.IO.StreamWriter(System.IO.Path.Combine(strFolder, "results.txt"), False)
        ' bAutomatic makes SNP_Hunt save images and skip its windows and messages. The Finally
        ' block clears it and closes the writer even if an open fails.
        bAutomatic = True
        Try
            For Each strFile As String In strFileNames
                strName = System.IO.Path.GetFileName(strFile)
                strDataFile = strFile
                Select Case strFileType
                    Case ".scf" : intC = SCFOpen(strFile, True)
                    Case ".rsd" : intC = OpenFile(strFile, True)
                    ' ".ab1" and ".abd" both fall through to ABIOpen.
                    Case Else : intC = ABIOpen(strFile, True)
                End Select
                For t = 0 To sequence.Count - 1
                    ' A file that cannot be read still gets one line for each target.
                    If intC <> 1 Then
                        sw.WriteLine(strName & vbTab & sequence(t) & vbTab & "could not be read")
                        Continue For
                    End If
                    Split_Target(sequence(t))
                    ' For example, the second target in sample.ab1 is saved as sample_2.png in the
                    ' same folder.
                    res = SNP_Hunt(System.IO.Path.Combine(strFolder, System.IO.Path.GetFileNameWithoutExtension(strFile) & "_" & (t + 1) & ".png"))
                    If res.Success Then
                        sw.WriteLine(strName & vbTab & sequence(t) & vbTab & res.Orientation & vbTab & strType)
                    Else
                        sw.WriteLine(strName & vbTab & sequence(t) & vbTab & "not found")
                    End If
                Next
            Next
        Finally
            bAutomatic = False
            sw.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Reverse complement of a sequence; letters other than A, C, G and T stay as they are.
    ''' </summary>
    Private Shared Function Reverse_Complement(ByVal str As String) As String
        ' For example, "AACGN" becomes "NCGTT": the letters are read from the end and each A, C, G
        ' or T is swapped with its pair.
        Dim sb As New System.Text.StringBuilder
        For i As Integer = str.Length - 1 To 0 Step -1
            Dim j As Integer = "ACGT".IndexOf(str(i))
            If j = -1 Then sb.Append(str(i)) Else sb.Append("TGCA"(j))
        Next
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Index of the 5' flank where it, any one base and the 3' flank stand in a row; -1 if none.
    ''' </summary>
    Private Shared Function Find_Target(ByVal strSeq As String, ByVal str5 As String, ByVal str3 As String) As Integer
        ' Each occurrence of the 5' flank is tried in turn. The single position after it is
        ' skipped, since any base may stand there. The length test keeps Substring inside the
        ' string.
        Dim i As Integer = strSeq.IndexOf(str5)
        Do While i <> -1
            ' For example, in "GGATTCAGG" with flanks "GAT" and "CAG", i is 1, 1+3+1+3 = 8 is not
            ' more than 9, and the substring at 5 is "CAG", so 1 is returned.
            If i + str5.Length + 1 + str3.Length <= strSeq.Length AndAlso strSeq.Substring(i + str5.Length + 1, str3.Length) = str3 Then Return i
            i = strSeq.IndexOf(str5, i + 1)
        Loop
        Return -1
    End Function
    ''' <summary>
    ''' Finds the target held in strStart, strA, strB and strEnd in the open trace, on either
    ''' strand, and shows it in an SNP image window; in a batch it saves the image to strImage
    ''' instead. The call, on the target's strand, is left in strType.
    ''' </summary>
    Private Function SNP_Hunt(Optional ByVal strImage As String = "") As Result
        Dim res As New Result
        Dim strFirst, strLast As String
        Dim pFirst, pLast As Point
        Dim bmp As Bitmap = Nothing
        ' The unclipped sequence is used because the offset found is later used directly as a
        ' colPBase key. That relies on one character per base.
        res.Ref = Get_Sequence(False)
        res.Query = strStart & strA & strEnd
        res.Start_Query_Offset = Find_Target(res.Ref, strStart, strEnd)
        If res.Start_Query_Offset = -1 Then
            ' The reverse strand is searched only when the forward search fails. Each flank is
            ' reverse-complemented and the two swap places, because on that strand the 3' flank's
            ' complement comes first.
            res.Reverse = True
            res.Start_Query_Offset = Find_Target(res.Ref, Reverse_Complement(strEnd), Reverse_Complement(strStart))
        End If
        res.Success = res.Start_Query_Offset <> -1
        If Not res.Success Then
            If Not bAutomatic Then MsgBox("The target " & strStart & " " & strA & "/" & strB & " " & strEnd & " was not found in this trace.", MsgBoxStyle.Information, "Not found")
            Return res
        End If
        ' The flank that comes first in trace order is labelled first.
        If res.Reverse Then
            strFirst = Reverse_Complement(strEnd)
            strLast = Reverse_Complement(strStart)
        Else
            strFirst = strStart
            strLast = strEnd
        End If
        ' pFirst is the first base of the leading flank. The key offset plus both flank lengths is
        ' the last base of the trailing flank: with offset 100 and 10-base flanks, the bases are
        ' 100 to 109, then the variant at 110, then 111 to 120.
        pFirst = colPBase(res.Start_Query_Offset.ToString)
        pLast = colPBase((res.Start_Query_Offset + strFirst.Length + strLast.Length).ToString)
        ' In a batch, DrawPlot is given the image path to save to. Interactively it returns the
        ' bitmap for the window.
        If bAutomatic Then
            DrawPlot(pFirst.X, pLast.X + intGap, strFirst, strLast, strA, strB, res.Start_Query_Offset, strImage)
        Else
            bmp = DrawPlot(pFirst.X, pLast.X + intGap, strFirst, strLast, strA, strB, res.Start_Query_Offset)
        End If
        ' Reverse_Complement followed by StrReverse complements each letter but keeps their order,
        ' so "AG" becomes "TC".
        If res.Reverse Then strType = StrReverse(Reverse_Complement(strType))
        If bAutomatic Then Return res
        Dim frm As New SNPImage
        frm.picSnp.Image = bmp
        frm.ClientSize = bmp.Size
        ' The title uses the file name after the last backslash, plus the call and its
        ' orientation.
        frm.Text = strDataFile.Substring(strDataFile.LastIndexOf("\") + 1) & ": " & strType & " (" & res.Orientation & ")"
        frm.Show()
        Return res
    End Function

End Class
