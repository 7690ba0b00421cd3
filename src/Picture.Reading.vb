Option Strict On
Imports System.Drawing.Drawing2D

Partial Public Class Picture
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns 1 once a trace has been read and analysed, and 0 if the file could not be read.
    ''' </summary>
    Private Function OpenFile(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer
        'subroutine for opening and reading files
        'accept opened filename and draw toand display it on picture

        Dim b() As Byte                                                 'holds the data from the file
        Dim i As Integer, c As Integer
        Dim iMinG() As Integer, iMinC() As Integer
        Dim fBaseT As Single, iMinA() As Integer
        Dim fBaseG As Single
        Dim fBaseA As Single
        Dim fBaseC As Single
        Dim iLength As Integer
        Dim arrRecords(,) As Integer

        'had cases of the file not being found.
        Text = "MegaBace trace of " & strfile.Substring(strfile.LastIndexOf("\") + 1)
        ' The title is set before the read, so it changes even when the file cannot be opened.
        Try
        'open specified file. create byte of br.length+1
        'get length of file to be opened and then set an array around that
            Dim br As New System.IO.FileStream(strfile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            ' The upper bound equals the file length, so the array has one byte more than the file
            ' and that last byte stays 0.
            ReDim b(CInt(br.Length))
            br.Read(b, 0, CInt(br.Length))
            br.Close()
            arrRecords = Read_Records(b)
            If arrRecords Is Nothing Then Exit Function

            ' These are the defaults for each load. GetPeaks replaces intGap with a value from the
            ' measured peak spacing unless it finds no peaks.
            intGap = 18
            intStep = 9
        Catch ex As Exception
            ' On any open or read failure the function returns 0, and ImageArray and the peak data
            ' keep the previous trace.
            Exit Function                                   'useful with explorer, nothing selected. Prob could do a warn
        End Try
        ImageArray = arrRecords
        'going through image array. all the data values. convert to ints and put into smaller array
        'Average of 4 bases
        For i = 0 To ImageArray.GetUpperBound(1) - 4
            ' Each sample becomes the rounded mean of the next four, not of itself. The loop must
            ' run upward so that index i is overwritten only after i + 1 to i + 4 are read. The
            ' last four samples keep their values.
            ImageArray(0, i) = CInt((ImageArray(0, i + 1) + ImageArray(0, i + 2) + ImageArray(0, i + 3) + ImageArray(0, i + 4)) / 4)
            ImageArray(1, i) = CInt((ImageArray(1, i + 1) + ImageArray(1, i + 2) + ImageArray(1, i + 3) + ImageArray(1, i + 4)) / 4)
            ImageArray(2, i) = CInt((ImageArray(2, i + 1) + ImageArray(2, i + 2) + ImageArray(2, i + 3) + ImageArray(2, i + 4)) / 4)
            ImageArray(3, i) = CInt((ImageArray(3, i + 1) + ImageArray(3, i + 2) + ImageArray(3, i + 3) + ImageArray(3, i + 4)) / 4)
        Next
        'skewing of graphs, keeping flat
        Dim iMinT() As Integer
        ' There is one slot per 100 samples, plus one. An upper bound of 1234 gives 12, so 13
        ' slots, and the last slot holds a partial window.
        iLength = ImageArray.GetUpperBound(1) \ 100
        ReDim iMinT(iLength)
        ReDim iMinC(iLength)
        ReDim iMinA(iLength)
        ReDim iMinG(iLength)
        iLength = 0
        i = 0
        iMinT(iLength) = Integer.MaxValue
        iMinG(iLength) = Integer.MaxValue
        iMinC(iLength) = Integer.MaxValue
        iMinA(iLength) = Integer.MaxValue
        ' iMinT, iMinG, iMinC and iMinA get the per-window minimum of channels 0 to 3. Each
        ' starts at Integer.MaxValue so the first sample always replaces it. Sample 0 is never
        ' included.
        For c = 1 To ImageArray.GetUpperBound(1)
            If ImageArray(0, c) < iMinT(iLength) Then iMinT(iLength) = ImageArray(0, c)
            If ImageArray(1, c) < iMinG(iLength) Then iMinG(iLength) = ImageArray(1, c)
            If ImageArray(2, c) < iMinC(iLength) Then iMinC(iLength) = ImageArray(2, c)
            If ImageArray(3, c) < iMinA(iLength) Then iMinA(iLength) = ImageArray(3, c)
            i = (i + 1)
            If i = 100 Then
                i = 0
                iLength = iLength + 1
                iMinT(iLength) = Integer.MaxValue
                iMinG(iLength) = Integer.MaxValue
                iMinC(iLength) = Integer.MaxValue
                iMinA(iLength) = Integer.MaxValue
            End If
        Next c
        i = 0
        iLength = 0
        For c = 0 To ImageArray.GetUpperBound(1)
            ' The baseline runs from this window's minimum toward the next window's. At i = 0 it
            ' is 1.01 times this window's minimum; at i = 50 it is 0.5 of the next plus 0.51 of
            ' this one.
            fBaseT = CInt((iMinT(iLength + 1) * ((i) / 100)) + (iMinT(iLength) * ((101 - i) / 100)))
            fBaseG = CInt((iMinG(iLength + 1) * ((i) / 100)) + (iMinG(iLength) * ((101 - i) / 100)))
            fBaseC = CInt((iMinC(iLength + 1) * ((i) / 100)) + (iMinC(iLength) * ((101 - i) / 100)))
            fBaseA = CInt((iMinA(iLength + 1) * ((i) / 100)) + (iMinA(iLength) * ((101 - i) / 100)))
            ImageArray(0, c) = ImageArray(0, c) - CInt(fBaseT) + 1
            ImageArray(1, c) = ImageArray(1, c) - CInt(fBaseG) + 1
            ImageArray(2, c) = ImageArray(2, c) - CInt(fBaseC) + 1
            ImageArray(3, c) = ImageArray(3, c) - CInt(fBaseA) + 1

            i = (i + 1)
            If i = 100 Then
                i = 0
                iLength = iLength + 1
                ' This keeps iLength + 1 inside the window arrays, so samples past the last full
                ' window keep interpolating between the final two windows, with i restarting at 0.
                If iLength + 1 > iMinT.GetUpperBound(0) Then iLength = iLength - 1
            End If
        Next c
        'noise filter, looks at values and adjusts Image histogram to them
        'substract each of the lines by the value below it.
        'noise filter min
        For i = 5 To ImageArray.GetUpperBound(1)
            ImageArray(0, i) = ImageArray(0, i) - ImageArray(1, i)
            If ImageArray(0, i) < 0 Then ImageArray(0, i) = 0
            ImageArray(2, i) = ImageArray(2, i) - (ImageArray(3, i) * 2)
            If ImageArray(2, i) < 0 Then ImageArray(2, i) = 0
            If ImageArray(0, i) > ImageArray(3, i) Then
                ImageArray(3, i) = ImageArray(3, i) - CInt(ImageArray(0, i) / 2)
                If ImageArray(3, i) < 0 Then ImageArray(3, i) = 0
            Else
                ImageArray(0, i) = ImageArray(0, i) - CInt(ImageArray(3, i) / 3)
                If ImageArray(0, i) < 0 Then ImageArray(0, i) = 0
            End If
            If ImageArray(1, i) > ImageArray(3, i) Then
                ImageArray(3, i) = ImageArray(3, i) - CInt(ImageArray(1, i) / 4)
                If ImageArray(3, i) < 0 Then ImageArray(3, i) = 0
            End If
            If ImageArray(0, i) > ImageArray(3, i) Then
                ImageArray(3, i) = ImageArray(3, i) - CInt(ImageArray(0, i) / 5)
                If ImageArray(3, i) < 0 Then ImageArray(3, i) = 0
            End If
            ' Channel 0 is copied five samples back, shifting it left of the other three channels.
            ' The loop starts at 5 for this write, and because the write lands behind i, later
            ' iterations still read unshifted values.
            ImageArray(0, i - 5) = ImageArray(0, i)
        Next i
        'Average of 4 bases
        For i = 0 To ImageArray.GetUpperBound(1) - 4
            ImageArray(0, i) = CInt((ImageArray(0, i + 1) + ImageArray(0, i + 2) + ImageArray(0, i + 3) + ImageArray(0, i + 4)) / 4)
            ImageArray(1, i) = CInt((ImageArray(1, i + 1) + ImageArray(1, i + 2) + ImageArray(1, i + 3) + ImageArray(1, i + 4)) / 4)
            ImageArray(2, i) = CInt((ImageArray(2, i + 1) + ImageArray(2, i + 2) + ImageArray(2, i + 3) + ImageArray(2, i + 4)) / 4)
            ImageArray(3, i) = CInt((ImageArray(3, i + 1) + ImageArray(3, i + 2) + ImageArray(3, i + 3) + ImageArray(3, i + 4)) / 4)
        Next
        Current_type = Seq_Type.rsd
        Read_data(ImageArray, blnDraw)
        Return 1
    End Function

    ''' <summary>
    ''' Reads a MegaBace file's 20-byte records into rows 0-3 of a new array. Returns Nothing when
    ''' no record holds the "BAR CODE" marker, so the file is not of this kind.
    ''' </summary>
    Private Shared Function Read_Records(ByVal b() As Byte) As Integer(,)
        Dim iVal As Integer                                             'iVal is index to move through bytes (20 bytes at a time)
        Dim i As Integer
        ' One column per 20 bytes: a 1000-byte file gives iLength 50, so 51 columns.
        Dim iLength As Integer = CInt((b.GetUpperBound(0) / 20))
        Dim ImageArray(4, iLength) As Integer
        'Read in data points. ABIF array. 20 byte blocks .abi file
        For iVal = 0 To b.GetUpperBound(0) - 10 Step 20
            ' The scan stops at the first 20-byte record whose bytes 2 to 10 equal this marker.
            ' Records before it fill columns 0 onward, and later columns stay 0.
            If b(iVal + 2) = 66 And b(iVal + 3) = 65 And b(iVal + 4) = 82 And b(iVal + 5) = 32 And b(iVal + 6) = 67 And b(iVal + 7) = 79 And b(iVal + 8) = 68 And b(iVal + 9) = 69 And b(iVal + 10) = 0 Then Return ImageArray
            'Convert bytes to integers
            ImageArray(0, i) = BitConverter.ToInt32(b, iVal + 4)
            ImageArray(1, i) = BitConverter.ToInt32(b, iVal + 8)
            ImageArray(2, i) = BitConverter.ToInt32(b, iVal + 12)
            ImageArray(3, i) = BitConverter.ToInt32(b, iVal + 16)
            i += 1
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a processed MegaBace .esd file: the same records as .rsd, taken as they are.
    ''' </summary>
    Private Function ESDOpen(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer
        Dim arrRecords(,) As Integer
        Try
            arrRecords = Read_Records(System.IO.File.ReadAllBytes(strfile))
        Catch ex As Exception
            Return 0
        End Try
        If arrRecords Is Nothing Then Return 0
        Return Load_Trace("Processed MegaBace trace of ", strfile, arrRecords, Seq_Type.rsd, blnDraw)
    End Function

    ''' <summary>
    ''' Reads the analysed channels, DATA 9 to 12, of an ABIF file (.ab1 or .abd).
    ''' </summary>
    Private Function ABIOpen(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer
        Return ABIFOpen(strfile, blnDraw, 9, "ABI trace of ")
    End Function

    ''' <summary>
    ''' Reads the raw channels, DATA 1 to 4, of an ABIF file.
    ''' </summary>
    Private Function ABIRawOpen(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer
        Return ABIFOpen(strfile, blnDraw, 1, "Raw ABI trace of ")
    End Function

    ''' <summary>
    ''' Reads n bytes at p as one big-endian unsigned number.
    ''' </summary>
    Private Shared Function BigEndian(ByVal b() As Byte, ByVal p As Integer, ByVal n As Integer) As Integer
        Dim v As Long
        For k As Integer = 0 To n - 1
            v = v * 256 + b(p + k)
        Next
        Return CInt(v And &H7FFFFFFF)
    End Function

    ''' <summary>
    ''' Reads the four channels DATA intFirstTag to intFirstTag + 3 of an ABIF file into the rows
    ''' that FWO_ names for them. Returns 0 and keeps the loaded trace when the file is not ABIF.
    ''' </summary>
    Private Function ABIFOpen(ByVal strfile As String, ByVal blnDraw As Boolean, ByVal intFirstTag As Integer, ByVal strKind As String) As Integer
        Dim b() As Byte
        Dim Channels(3) As DataStructure
        Dim strOrder As String = ""
        Dim arrData(,) As Integer
        Dim i, c, p, v As Integer
        Try
            b = System.IO.File.ReadAllBytes(strfile)
            If System.Text.Encoding.ASCII.GetString(b, 0, 4) <> "ABIF" Then Return 0
            For i = 0 To BigEndian(b, 18, 4) - 1
                p = BigEndian(b, 26, 4) + i * 28
                Dim Entry As New DataStructure
                Entry.Name = System.Text.Encoding.ASCII.GetString(b, p, 4)
                Entry.Tag_Number = BigEndian(b, p + 4, 4)
                Entry.Var_Type = BigEndian(b, p + 8, 2)
                Entry.Element_Lenght = BigEndian(b, p + 10, 2)
                Entry.Var_Length = BigEndian(b, p + 12, 4)
                Entry.byteLenght = BigEndian(b, p + 16, 4)
                ' Data of four bytes or less sits in the offset field itself.
                If Entry.byteLenght <= 4 Then Entry.Start = p + 20 Else Entry.Start = BigEndian(b, p + 20, 4)
                If Entry.Name = "FWO_" And Entry.Tag_Number = 1 Then
                    Entry.dataString = System.Text.Encoding.ASCII.GetString(b, Entry.Start, Entry.Var_Length)
                    strOrder = Entry.dataString
                ElseIf Entry.Name = "DATA" And Entry.Tag_Number >= intFirstTag And Entry.Tag_Number <= intFirstTag + 3 Then
                    Channels(Entry.Tag_Number - intFirstTag) = Entry
                End If
            Next
            If strOrder.Length < 4 Then Return 0
            For i = 0 To 3
                If Channels(i) Is Nothing Then Return 0
                Channels(i).Sequence = strOrder.Substring(i, 1).ToUpper
                If Channels(i).Var_Length > c Then c = Channels(i).Var_Length
            Next
            ReDim arrData(4, c - 1)
            For Each Entry As DataStructure In Channels
                For i = 0 To Entry.Var_Length - 1
                    v = BigEndian(b, Entry.Start + i * 2, 2)
                    If v > &H7FFF Then v -= &H10000
                    arrData(Entry.Array_Index, i) = v
                Next
            Next
        Catch ex As Exception
            Return 0
        End Try
        Return Load_Trace(strKind, strfile, arrData, Seq_Type.ab1, blnDraw)
    End Function

    ''' <summary>
    ''' Reads a Staden .scf trace: second-difference channels from version 3 on, interleaved
    ''' samples before it. Returns 0 and keeps the loaded trace when the file is not SCF.
    ''' </summary>
    Private Function SCFOpen(ByVal strfile As String, ByVal blnDraw As Boolean) As Integer
        Dim b() As Byte
        Dim arrData(,) As Integer
        Dim intSamples, intOffset, intSize, intMask, i, c, v As Integer
        Dim Channel As New DataStructure
        Try
            b = System.IO.File.ReadAllBytes(strfile)
            If System.Text.Encoding.ASCII.GetString(b, 0, 4) <> ".scf" Then Return 0
            intSamples = BigEndian(b, 4, 4)
            intOffset = BigEndian(b, 8, 4)
            intSize = BigEndian(b, 40, 4)
            If intSize <> 1 And intSize <> 2 Then Return 0
            intMask = CInt(2 ^ (8 * intSize)) - 1
            ReDim arrData(4, intSamples - 1)
            For c = 0 To 3
                ' Channels come in the order A, C, G, T; Array_Index gives each one's row.
                Channel.Sequence = "ACGT".Substring(c, 1)
                If Val(System.Text.Encoding.ASCII.GetString(b, 36, 4)) >= 3 Then
                    For i = 0 To intSamples - 1
                        arrData(Channel.Array_Index, i) = BigEndian(b, intOffset + (c * intSamples + i) * intSize, intSize)
                    Next
                    ' Two running sums undo the second differences.
                    For p As Integer = 1 To 2
                        v = 0
                        For i = 0 To intSamples - 1
                            v = (v + arrData(Channel.Array_Index, i)) And intMask
                            arrData(Channel.Array_Index, i) = v
                        Next
                    Next
                Else
                    For i = 0 To intSamples - 1
                        arrData(Channel.Array_Index, i) = BigEndian(b, intOffset + (i * 4 + c) * intSize, intSize)
                    Next
                End If
            Next
        Catch ex As Exception
            Return 0
        End Try
        Return Load_Trace("Staden trace of ", strfile, arrData, Seq_Type.scf, blnDraw)
    End Function

    ''' <summary>
    ''' Makes a trace read by ESDOpen, ABIFOpen or SCFOpen the loaded one, as OpenFile does, and
    ''' calls its bases.
    ''' </summary>
    Private Function Load_Trace(ByVal strKind As String, ByVal strfile As String, ByVal arrData(,) As Integer, ByVal Kind As Seq_Type, ByVal blnDraw As Boolean) As Integer
        Text = strKind & strfile.Substring(strfile.LastIndexOf("\") + 1)
        intGap = 18
        intStep = 9
        ImageArray = arrData
        Current_type = Kind
        Read_data(ImageArray, blnDraw)
        Return 1
    End Function

    Private Function GetNext(ByVal LopIndex As Integer, ByVal LopStart As Integer) As Point
        Dim c As Integer, tempPoint As Point                'compares x and y
        tempPoint.Y = 1000                                  'set a max value for y

        For c = LopStart To LopStart + 1000                 'start at real y star
            If ImageArray(LopIndex, LopStart) < tempPoint.Y Then            'if actual y index is less then the last greatest index, save it.
                tempPoint.Y = ImageArray(0, LopStart)                       'y index is the actual y at the index, new gratest y
                tempPoint.X = LopStart - c                                  'lowest point in y at index
            End If                                          'move along
        Next
        Return tempPoint                                    'return the x and y index of the recognized trough
    End Function

    ''' <summary>
    ''' Arrays are references, so row 4 written through this parameter lands in the form's
    ''' ImageArray, which Stats reads.
    ''' </summary>
    Private Sub Read_data(ByVal ImageArray(,) As Integer, ByVal blnDraw As Boolean)
        Dim Maxx%, i%
        Dim TypicalSpace As Integer                                          'typicle space between peaks, will calc later and use for smartness
        ' Traces with an upper bound under 200 get no peak calls, and colPBase and the statistics
        ' keep the previous trace's values.
        If ImageArray.GetUpperBound(1) < 200 Then
            Exit Sub
        End If
        ' Starts at 3 and stops 8 before the end because the peak test reads three samples either
        ' side.
        For i = 3 To ImageArray.GetUpperBound(1) - 8
            'i=3 cause there arent many extra base pairs up there.
            ImageArray(4, i) = 0
            Maxx = 0
            If Maxx < ImageArray(0, i) Then Maxx = ImageArray(0, i)
            If Maxx < ImageArray(1, i) Then Maxx = ImageArray(1, i)
            If Maxx < ImageArray(2, i) Then Maxx = ImageArray(2, i)
            If Maxx < ImageArray(3, i) Then Maxx = ImageArray(3, i)
            ' The cut-off starts at 50 and is set back to 50 at the end of Read_data, so a cut-off
            ' chosen by hand holds for one reading only.
            If Maxx > iCutOff Then
                ' The first matching case wins, so ties go to G, then C, then A, then T. Row 4
                ' stores the base's character code: 71 for G, 67 for C, 65 for A and 84 for T,
                ' from channels 1, 2, 3 and 0.
                Select Case Maxx
                    Case ImageArray(1, i)     'G
                        ' A sample counts as a peak only when the samples three either side are
                        ' not 10 or more above it. With 200 at i, 209 three back passes and 210
                        ' fails.
                        If ImageArray(1, i - 3) - ImageArray(1, i) < 10 And ImageArray(1, i) - ImageArray(1, i + 3) > -10 Then ImageArray(4, i) = 71  'G
                    Case ImageArray(2, i)                                                                                                       'C
                        If ImageArray(2, i - 3) - ImageArray(2, i) < 10 And ImageArray(2, i) - ImageArray(2, i + 3) > -10 Then ImageArray(4, i) = 67  'C
                    Case ImageArray(3, i)                                                                                                       'A
                        If ImageArray(3, i - 3) - ImageArray(3, i) < 10 And ImageArray(3, i) - ImageArray(3, i + 3) > -10 Then ImageArray(4, i) = 65  'A
                    Case ImageArray(0, i)                                                                                                       'T
                        If ImageArray(0, i - 3) - ImageArray(0, i) < 10 And ImageArray(0, i) - ImageArray(0, i + 3) > -10 Then ImageArray(4, i) = 84  'T
                End Select
            End If
        Next

        ' intStep is 9, so GetPeaks works with a step of 13.
        TypicalSpace = GetPeaks(ImageArray, intStep, True)
        'now we have the peaks in a collection
        Stats()
        CheckSpacing(TypicalSpace)                          'checks the spacing around each peak. if its too close it gets deleted

        If blnDraw = False Then DrawPlot(-1, -1)            'out of range value, no files open, do a resize on form
        iCutOff = 50                                        'the next file is called with the default cut-off again
    End Sub

    Private Function GetPeaks(ByVal ImageArray(,) As Integer, ByVal intstepper As Integer, ByVal MakeProb As Boolean) As Integer
        Dim CollectTemp As New Collection                           'temp collection of x,y peaks (x,y) (ABC..)
        Dim arrPLength(,) As Integer

        intstepper += 4
        'Given cycle will return the next peak
        'Passed the dataarray, and a cycle    0 1 2 3 
        'returns the next peak or 0,0 if there is not one.              'XYAC
        'Read in sequence.
        'start at x=0, Get the next peak, if x on current peak is = 0 then we are at the end of the array
        Dim tempPoint As Point
        Dim intNext As Integer, intXIndex As Integer                    'next integer and x index of the array


        For intXIndex = 0 To ImageArray.GetUpperBound(1) - 100      'intX less than upperbound of array
            ' A peak is recorded at each rising edge of row 4, at the index just before the
            ' nonzero sample. Both branches store the same point, so every edge is kept. Keys run
            ' "0", "1" and so on in insertion order, and later lookups rely on that. The scan
            ' stops 100 samples before the end.
            If ImageArray(4, intXIndex + 1) <> 0 And ImageArray(4, intXIndex) = 0 Then      'if next integer isnt 0 and current is
                If intXIndex - intNext > intstepper Then            'x index less pointer greater than step
                    intNext = intXIndex                                                     'set next to current index
                    tempPoint.X = intXIndex
                    tempPoint.Y = ImageArray(4, intXIndex + 1)      'set y as the next integer
                    CollectTemp.Add(tempPoint, CollectTemp.Count.ToString)      'add point to collection with collection count being index
                Else
                    If intXIndex - intNext <= intstepper Then        'if greater than pointer but less than step
                        intNext = intXIndex
                        tempPoint.X = intXIndex
                        tempPoint.Y = ImageArray(4, intXIndex + 1)      'set y as the next integer
                        CollectTemp.Add(tempPoint, CollectTemp.Count.ToString)      'add point to collection with collection count being index
                    End If
                End If
            End If
        Next
        'keep adding to collection if its a peak and a trough
        'keep looking counting the number of steps until the next peak
        '                                                               'array with A,C,G,T. Longest peak def betw/ peaks and min gap. 
        'build the GGgrape collection:
        Dim intX2 As Integer, intT() As Integer                        'sortgap so you can sort use some intial gap and use how much diff it is from most common gap       
        Dim Gap As Integer, MG As Integer, aG As Integer               'Get most gap
        Dim P1 As Point, P2 As Point
        ' Local Y counts inserted midpoint peaks minus skipped weak peaks, which keeps arrPLength
        ' column X + Y aligned with the peak being written.
        Dim X As Integer, Y As Integer, TypicalSpace As Integer
        Dim intT2 As Integer, intHeight As Integer, intSpacing As Integer

        intX2 = 0
        ReDim intT(CollectTemp.Count - 1)
        Gap = 0
        aG = 0
        For X = 0 To CollectTemp.Count - 2
            P1 = CType(CollectTemp(X.ToString()), Point)
            P2 = CType(CollectTemp((X + 1).ToString()), Point)
            ' Gaps of 75 or more count as breaks and stay 0 in intT.
            If P2.X - P1.X < 75 Then
                Gap = Gap + 1
                aG = aG + (P2.X - P1.X)
                intT(X) = P2.X - P1.X
            End If
        Next
        ' With no peaks the index is out of range and the exception is swallowed, so intGap keeps
        ' its previous value and intSpacing stays 0.
        Try
            Array.Sort(intT)
            ' After the loop X equals Count - 1, so this takes element (Count - 2) \ 2 of the
            ' sorted gaps. That includes zeros for gaps of 75 or more and for the unused last
            ' slot. A middle gap of 10 gives intGap 16 and intSpacing 5; a gap of 9 gives 14 and
            ' 4, since CInt rounds 4.5 to even.
            intGap = CInt((intT((X - 1) \ 2) * 1.6))
            intSpacing = CInt((intT((X - 1) \ 2) * 0.5))
            Exit Try
        Catch ex As Exception
        End Try

        'Build Probability Function.
        'intgap is used here
        'TYpical step size here is 9 pixels to the right of each peak.
        ReDim arrPLength(1, CollectTemp.Count - 1)
        colPBase = New Collection
        For X = 0 To CollectTemp.Count - 1                          'all the x values from start to end
            P1 = CType(CollectTemp(X.ToString()), Point)
            ' MG is the previous peak's height, and 0 for the first peak.
            MG = intHeight
            ' Maps the base code to its channel; any other code keeps the previous Gap.
            Select Case P1.Y
                Case 65
                    Gap = 3
                Case 67
                    Gap = 2
                Case 71
                    Gap = 1
                Case 84
                    Gap = 0
            End Select
            intHeight = ImageArray(Gap, P1.X)
            ' Only the first peak farther than intGap from sample 0 sets the start, and that peak
            ' itself is not added.
            If P1.X - intX2 > intGap And intX2 = 0 Then
                intX2 = P1.X                                        'set start of intgap distance
            ElseIf P1.X - intX2 > intGap And intX2 <> 0 Then        'if between the new and old peak is min dist # of bases away
                ' When two peaks are more than intGap apart, the strongest channel at their
                ' midpoint is tried as a missing base. T is the default, and ties keep the earlier
                ' channel.
                TypicalSpace = (P1.X - intX2) \ 2                   'the closest available peak
                aG = ImageArray(0, intX2 + TypicalSpace)            'av 0 of the approximate peak = A value in array
                P2.X = intX2 + TypicalSpace
                P2.Y = 84
                If aG < ImageArray(1, intX2 + TypicalSpace) Then
                    aG = ImageArray(1, intX2 + TypicalSpace)
                    P2.Y = 71
                End If
                If aG < ImageArray(2, intX2 + TypicalSpace) Then
                    aG = ImageArray(2, intX2 + TypicalSpace)
                    P2.Y = 67
                End If
                If aG < ImageArray(3, intX2 + TypicalSpace) Then
                    aG = ImageArray(3, intX2 + TypicalSpace)
                    P2.Y = 65
                End If
                ' The midpoint is kept only if it is above a fifth of the previous peak's height:
                ' with MG 500 it needs more than 100.
                If aG > MG / 5 Then                                 'if chosen peak is more then a fifth of the current peak. Here we are assuming the peak with the greatest y value isnt a peak just a dot or gitter
                    colPBase.Add(P2, colPBase.Count.ToString)
                    arrPLength(0, X + Y) = 1
                    arrPLength(1, X + Y) = P2.X
                    Y = Y + 1
                    ReDim Preserve arrPLength(1, arrPLength.GetUpperBound(1) + 1)
                    arrPLength(0, X + Y) = 0
                    arrPLength(1, X + Y) = P1.X
                    intT2 = 0
                    colPBase.Add(P1, colPBase.Count.ToString)
                    intX2 = P1.X                                    'move point 
                Else                                                'green values, y values close together, but not quite the same. 
                    'if current peak is more then a fifth of the difference between the other peak
                    arrPLength(0, X + Y) = intT2 + 1
                    arrPLength(1, X + Y) = P1.Y
                    intT2 = arrPLength(0, X + Y)
                    colPBase.Add(P1, colPBase.Count.ToString)
                    intX2 = P1.X
                End If


            Else
                ' A close peak below a third of the previous height is dropped: with MG 300, that
                ' means heights under 100. The next peak reuses its column.
                If intHeight < MG / 3 Then                          'if smaller than a third
                    'pass over (skip)
                    arrPLength(0, X + Y) = 0
                    intT2 = 0
                    Y = Y - 1                                       'remove the last value from the prob
                Else                                                'values on the scale + or - or *, height is determined by js
                    arrPLength(0, (X + Y)) = intT2 + 1
                    arrPLength(1, X + Y) = P1.Y                     'y is on top
                    intT2 = arrPLength(0, X + Y)                    'put x in the collection at peak and y in list of letters. 
                    colPBase.Add(P1, colPBase.Count.ToString)       'letters will be ACGT, x will be the level of the letters
                    intX2 = P1.X                                    ' this step is how tall the letter is
                End If
            End If
        Next

        'Run backwards to remove the stepups
        intT2 = 0
        ' The backward pass limits each count to one more than the count after it, turning rising
        ' runs into tents: 1, 2, 3, 4 becomes 1, 2, 2, 1.
        For X = arrPLength.GetUpperBound(1) To 0 Step -1            'go through every value backwards
            If arrPLength(0, X) > intT2 Then                        'removing the step ups
                intT2 = intT2 + 1
                arrPLength(0, X) = intT2
            Else
                intT2 = arrPLength(0, X) - 1
            End If
            'Build probability Function, that is attached to the x axis.
        Next
        For X = 0 To arrPLength.GetUpperBound(1)
            ' Counts are capped at 20, the same scale CheckSpacing uses.
            If arrPLength(0, X) > 20 Then arrPLength(0, X) = 20
        Next
        If colPBase.Count <> 0 And MakeProb = True Then BP_Prob(colPBase, arrPLength)
        ' Returns half the typical gap, not intGap.
        Return intSpacing                                           'gets typical peak spacing
    End Function

    Private Sub CheckSpacing(ByVal TypicalSpace As Integer)
        Dim tempPBase As Collection
        Dim arrPLength2(,) As Integer
        Dim intX2 As Integer, Gap As Integer
        'Check spacing between peak that are too close to be real
        'This will do it repeatedly until all spaces are adqate
        'adquate = each peak is higher then an average peak

        Dim Pointer As Boolean
        ' Repeats until a pass drops no peak. Each pass rebuilds colPBase and calls BP_Prob.
        Do
            tempPBase = New Collection
            intX2 = 0
            ' Sized for every entry of colProb, so the columns of dropped peaks stay 0 at the end.
            ReDim arrPLength2(1, colProb.Count - 1)

            Dim BaseInfo As BasePair
            Pointer = False

            For Each BaseInfo In colProb
                ' A peak is tested only after three peaks in a row with Peak3Ratio above 0.75. The
                ' counter then restarts, counting from this peak.
                If Gap = 3 Then
                    Gap = 0
                    If AnalysisPeaks(BaseInfo, TypicalSpace) = True Then    'if next peak is a peak, continue
                        tempPBase.Add(New Point(BaseInfo.X, BaseInfo.Y), tempPBase.Count.ToString)
                        ' Distance is scaled to 0 to 20: 0 gives 20 and 0.5 gives 10.
                        arrPLength2(0, intX2) = CInt(20 * (1 - BaseInfo.Distance))
                        arrPLength2(1, intX2) = BaseInfo.Y
                        intX2 = intX2 + 1
                    Else                                                    'if its not higher then space, delete it and set pointer to true for the do loop
                        Pointer = True
                    End If
                ElseIf Gap <> 3 Then
                    tempPBase.Add(New Point(BaseInfo.X, BaseInfo.Y), tempPBase.Count.ToString)
                    arrPLength2(0, intX2) = CInt(20 * (1 - BaseInfo.Distance))
                    arrPLength2(1, intX2) = BaseInfo.Y
                    intX2 = intX2 + 1
                End If
                If BaseInfo.Peak3Ratio > 0.75 Then
                    Gap = Gap + 1
                Else
                    Gap = 0
                End If
            Next BaseInfo
            colPBase = tempPBase
            If colPBase.Count <> 0 Then BP_Prob(colPBase, arrPLength2)
        Loop Until Pointer = False
    End Sub

    Private Function AnalysisPeaks(ByVal BaseInfo As BasePair, ByVal TypicalSpace As Integer) As Boolean
        'Analysis peaks to check spacing
        '
        'Get Distance from this bp to the previous basepair
        Dim Prev As BasePair, PrevDist As Integer
        Dim Post As BasePair, PrevPost As Integer
        Dim MinP As Integer
        Try
            ' Neighbours are looked up by Key plus or minus one. If either is missing, as at the
            ' ends, the peak is kept.
            Prev = CType(colProb((CInt(BaseInfo.Key) - 1).ToString()), BasePair)   'old peak
            Post = CType(colProb((CInt(BaseInfo.Key) + 1).ToString()), BasePair)   'new peak
        Catch ex As Exception
            'END OF COLLECTION
            Return True
        End Try
        PrevDist = BaseInfo.X - Prev.X                                      'get distance between current and last peak
        PrevPost = Post.X - BaseInfo.X                                      'get distance between current and next
        If Prev.PeakHeight > Post.PeakHeight Then                           'set the lowest of the two to the variable MinP
            MinP = Post.PeakHeight
        Else
            MinP = Prev.PeakHeight
        End If
        ' TypicalSpace is ByVal, so this only raises the local threshold: with spacing 5, both
        ' distances must exceed 6.
        TypicalSpace = TypicalSpace + 1

        ' A well-spaced peak survives if it is above a third of the lower neighbour; a crowded one
        ' must exceed it. With neighbours 300 and 450, that means above 100 or above 300.
        If PrevDist > TypicalSpace And PrevPost > TypicalSpace Then         'if both updt and previously were larger then average
            If BaseInfo.PeakHeight * 3 > MinP Then                          'return true if it fits within the peak
                Return True                                                 'return false if its not
            Else
                Return False
            End If
        Else                                                                'if theyre both lower then average
            If BaseInfo.PeakHeight > MinP Then                              'return true if its not lower then the average
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Sub Stats()
        Dim i As Integer, c As Integer, e As Integer
        c = 0                                                               'c is the value of the number of peaks in the collection
        e = ImageArray.GetUpperBound(1)
        ' Averages and counts are zeroed before the Try but the spreads and limits are not, so a
        ' failure keeps the previous sA to lT.
        lngAveA = 0 : lngAveC = 0 : lngAveG = 0 : lngAveT = 0               'start all averages and counts at zero
        iCountA = 0 : iCountC = 0 : iCountG = 0 : iCountT = 0
        Dim Pa As Point
        Try
            For i = 0 To colPBase.Count - 1                                 'count from zero through all peaks
                Pa = CType(colPBase(i.ToString()), Point)                   'convert the collection of peakbases to Pa as a point
                Select Case Pa.Y
                    Case 65
                        lngAveA = lngAveA + ImageArray(3, Pa.X)             'for letters, take values of imagearray with letter index at collection point x
                        iCountA = iCountA + 1                               'how many are they?
                    Case 67
                        lngAveC = lngAveC + ImageArray(2, Pa.X)
                        iCountC = iCountC + 1
                    Case 71
                        lngAveG = lngAveG + ImageArray(1, Pa.X)
                        iCountG = iCountG + 1
                    Case 84
                        lngAveT = lngAveT + ImageArray(0, Pa.X)
                        iCountT = iCountT + 1
                End Select
            Next

            If iCountA > 0 Then
                ' CInt rounds halves to even: 901 / 2 = 450.5 becomes 450.
                lngAveA = CInt(lngAveA / iCountA)                           'total values of coll / totalcount of theit peak = average
            Else
                lngAveA = 0
            End If
            If iCountC > 0 Then
                lngAveC = CInt(lngAveC / iCountC)
            Else
                lngAveC = 0
            End If
            If iCountG > 0 Then
                lngAveG = CInt(lngAveG / iCountG)
            Else
                lngAveG = 0
            End If
            If iCountT > 0 Then
                lngAveT = CInt(lngAveT / iCountT)
            Else
                lngAveT = 0
            End If

            'ave is the average of each c,g,a,t, etc = total y levels/ the numbers
            Dim Sum_As As Long, Sum_Cs As Long, Sum_Gs As Long, Sum_Ts As Long

            For i = 0 To colPBase.Count - 1                                 'go through the values
                Pa = CType(colPBase(i.ToString()), Point)                   'peakbase pa
                Select Case Pa.Y
                    Case 65
                        Sum_As = Sum_As + CLng(((ImageArray(3, Pa.X) - lngAveA) ^ 2))
                    Case 67
                        Sum_Cs = Sum_Cs + CLng(((ImageArray(2, Pa.X) - lngAveC) ^ 2))
                    Case 71
                        Sum_Gs = Sum_Gs + CLng(((ImageArray(1, Pa.X) - lngAveG) ^ 2))
                    Case 84
                        Sum_Ts = Sum_Ts + CLng(((ImageArray(0, Pa.X) - lngAveT) ^ 2))
                End Select
            Next

            If iCountA > 0 Then                                    'standard deviation 
                ' The spread divides by the count, not by count - 1.
                sA = CSng(Math.Sqrt((Sum_As / iCountA)))
                ' The limit is the mean plus three spreads: a mean of 400 with spread 50 gives
                ' 550.
                lA = CLng((sA * 3) + lngAveA)
            Else
                sA = 0
                lA = 0
            End If
            If iCountC > 0 Then
                sC = CSng(Math.Sqrt((Sum_Cs / iCountC)))
                lC = CLng((sC * 3) + lngAveC)
            Else
                sC = 0
                lC = 0
            End If
            If iCountG > 0 Then
                sG = CSng(Math.Sqrt((Sum_Gs / iCountG)))
                lG = CLng((sG * 3) + lngAveG)
            Else
                sG = 0
                lG = 0
            End If
            If iCountT > 0 Then
                sT = CSng(Math.Sqrt((Sum_Ts / iCountT)))
                lT = CLng((sT * 3) + lngAveT)
            Else
                sT = 0
                lT = 0
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
