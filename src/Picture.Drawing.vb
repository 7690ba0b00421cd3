' Renders four-channel trace data from ImageArray as line plots, two pixels per sample, with rows
' 0 to 3 drawn red, black, blue and green and base letters from colPBase written above the traces.
' The Sub overload draws the whole trace across a series of panel-wide bitmaps kept in bmpImages
' and shows the first three in P1, P2 and P3. The Function overload draws one sample range into a
' new bitmap and returns it. Both read bases from colPBase by the string keys "0", "1", and so on,
' where a Point holds the sample position in X and a character code in Y. At a base, both compare
' four channel intensities to choose between a single letter and a two-base IUPAC ambiguity code,
' and each call leaves its last result in the field strType. The Sub writes its ambiguity codes
' back into colPBase, so a later call to the Function prints those letters for the same bases.
Partial Public Class Picture
    Inherits System.Windows.Forms.Form

#Region " Drawing "

   ''' <summary>
   ''' Returns a bitmap two pixels wide per sample, scaled so the range's highest value fills the
   ''' height. It returns Nothing if ImageArray cannot be read. The caller owns the returned bitmap:
   ''' only the graphics object, font, brushes and pens made here are disposed.
   ''' </summary>
   Private Function DrawPlot(ByVal StartPoint As Integer, ByVal EndPoint As Integer, ByVal StartSeq As String, ByVal EndSeq As String, ByVal AlleleA As String, ByVal AlleleB As String, ByVal Offset As Int32) As Bitmap
        Dim bmpImage As Bitmap
        Dim max, x1, count As Int32

        Dim BasePoint As Point
        Dim rectSource As Rectangle

        Dim SBrush As SolidBrush
        Dim fntB As SolidBrush
        Dim fntR As SolidBrush
        Dim ftnt As Font
        Dim gs As Graphics

        Dim i, i2 As Integer

        Dim StartP, EndP, SeqPointX, PlotWidth As Integer
        Dim scalery As Single
        Dim intALL(), intBase As Integer, tempMaxBaseIndex As String, tempSecond, tempMax As Integer
        Dim R_redPen1 As Pen
        Dim R_bluePen1 As Pen
        Dim R_blackPen1 As Pen
        Dim R_greenPen1 As Pen

        Dim R_redPen2 As Pen = New Pen(Color.Red, 2)
        Dim R_bluePen2 As Pen = New Pen(Color.Blue, 2)
        Dim R_blackPen2 As Pen = New Pen(Color.Black, 2)
        Dim R_greenPen2 As Pen = New Pen(Color.Green, 2)

        R_greenPen1 = New Pen(Color.Green, 1)
        R_blackPen1 = New Pen(Color.Black, 1)
        R_bluePen1 = New Pen(Color.Blue, 1)
        R_redPen1 = New Pen(Color.Red, 1)

        R_redPen1.DashStyle = Drawing2D.DashStyle.Dot
        R_bluePen1.DashStyle = Drawing2D.DashStyle.Dot
        R_blackPen1.DashStyle = Drawing2D.DashStyle.Dot
        R_greenPen1.DashStyle = Drawing2D.DashStyle.Dot
        ' Slots 0 to 3 hold the intensities of channels 0 to 3, which the comparisons below name
        ' T, G, C and A.
        ReDim intALL(3)

        Try
            StartP = StartPoint
            ' If ImageArray is Nothing, GetUpperBound throws and the function returns Nothing
            ' before drawing anything. A start outside the array falls back to sample 0.
            If StartP < 0 Or StartP > ImageArray.GetUpperBound(1) Then
                StartP = 0
            End If
        Catch ex As Exception
            Exit Function
        End Try

        Try
            EndP = EndPoint
            ' An end below 1 or past the array falls back to the last sample.
            If EndP < 1 Or EndP > ImageArray.GetUpperBound(1) Then
                EndP = ImageArray.GetUpperBound(1)
            End If
        Catch ex As Exception
            Exit Function
        End Try

        ' A reversed range is swapped, with PlotWidth as the temporary, so 200 and 100 become 100
        ' and 200.
        If StartP > EndP Then
            PlotWidth = StartP
            StartP = EndP
            EndP = PlotWidth
        End If
        ' The first StartSeq.Length bases at or after the start print in black as stored. The next
        ' AlleleA.Length bases get the ambiguity test, and any later bases print in black again.
        x1 = StartSeq.Length()

        intBase = AlleleA.Length

        ftnt = New Font("Arial", 8)
        fntB = New SolidBrush(Color.Black)
        fntR = New SolidBrush(Color.Red)
        SBrush = New SolidBrush(Color.White)

        i2 = 0
        PlotWidth = EndP - StartP
        ' EndP equal to StartP still gets a bitmap, two pixels wide.
        If PlotWidth = 0 Then PlotWidth = 1

        ' max starts at 0 and is taken over all four channels, but only within the clamped range,
        ' so each range fills the bitmap height.
        For x2 As Integer = 0 To 3
            For count = StartP To EndP
                If max < ImageArray(x2, count) Then
                    max = ImageArray(x2, count)
                End If
            Next
        Next

        ' Each sample steps two pixels, so start 100 and end 150 give a bitmap 100 pixels wide.
        bmpImage = New Bitmap(PlotWidth * 2, P1.Height, Imaging.PixelFormat.Format24bppRgb)
        rectSource.X = 0
        rectSource.Y = 0
        rectSource.Width = PlotWidth * 2
        rectSource.Height = P1.Height
        ' Example: height 300 and peak 1500 give 0.2 pixels per unit. A range with no signal is
        ' scaled as if its peak were 1.
        If max = 0 Then max = 1
        scalery = bmpImage.Height / max
        ' max now serves as the baseline y: a value v is plotted at height minus v times scalery,
        ' so larger values sit higher.
        max = bmpImage.Height

        i = StartP

        PlotWidth = 0
        SeqPointX = 0

        If i >= 0 Then 'keep point of seek base
            ' Leaves i2 at the key of the first base at or after the start, with BasePoint on
            ' that base; later keys are then stepped through in order.
            For i2 = 0 To colPBase.Count - 1

                BasePoint = colPBase(i2.ToString())

                If BasePoint.X >= i Then
                    Exit For
                End If
            Next
        End If
        SeqPointX = 0 'Start X=0

        gs = Graphics.FromImage(bmpImage)
        gs.FillRectangle(SBrush, rectSource)

        For count = 0 To EndP - StartP

            ' Each segment joins sample i to sample i + 1 across two pixels. Because sample i + 1
            ' is read, the loop must stop before i + 1 passes the last index.
            gs.DrawLine(R_redPen2, SeqPointX, max - CInt(ImageArray(0, i) * scalery), SeqPointX + 2, max - CInt(ImageArray(0, i + 1) * scalery))
            gs.DrawLine(R_blackPen2, SeqPointX, max - CInt(ImageArray(1, i) * scalery), SeqPointX + 2, max - CInt(ImageArray(1, i + 1) * scalery))
            gs.DrawLine(R_bluePen2, SeqPointX, max - CInt(ImageArray(2, i) * scalery), SeqPointX + 2, max - CInt(ImageArray(2, i + 1) * scalery))
            gs.DrawLine(R_greenPen2, SeqPointX, max - CInt(ImageArray(3, i) * scalery), SeqPointX + 2, max - CInt(ImageArray(3, i + 1) * scalery))

            ' Any exception in the labelling step is swallowed, and the trace keeps drawing.
            Try
                ' A label is drawn only when the current sample is the next base's position. Bases
                ' are consumed in key order, so their X values must rise with the key; otherwise a
                ' base behind i is never matched and blocks all later ones.
                If BasePoint.X = i Then

                    If x1 > 0 Then
                        gs.DrawString(Chr(BasePoint.Y), ftnt, fntB, SeqPointX, 20)
                        x1 = x1 - 1

                    ElseIf intBase > 0 Then
                        '------------------------------------ASCII Startpoint N GetMaxValues
                        intALL(0) = Maxium_Intensity(0, i + 2, 1)
                        intALL(1) = Maxium_Intensity(1, i + 2, 1)
                        intALL(2) = Maxium_Intensity(2, i + 2, 1)
                        intALL(3) = Maxium_Intensity(3, i + 2, 1)
                        '------------------------------------Get Max Base
                        tempMax = intALL(0)
                        ' Strict comparisons let ties keep the earlier channel: with T and G both
                        ' at 800, T wins.
                        tempMaxBaseIndex = "T"

                        If intALL(1) > tempMax Then
                            tempMax = intALL(1)
                            tempMaxBaseIndex = "G"
                        End If

                        If intALL(2) > tempMax Then
                            tempMax = intALL(2)
                            tempMaxBaseIndex = "C"
                        End If

                        If intALL(3) > tempMax Then
                            tempMax = intALL(3)
                            tempMaxBaseIndex = "A"
                        End If

                        strType = tempMaxBaseIndex
                        '------------------------------------Calculate Rank of SecondMax
                        tempSecond = 0
                        ' Any channel equal to the top value is left out of the runner-up search.
                        ' For example, T 300, G 900, C 500 and A 100 give strType "GC" and
                        ' tempSecond 500.
                        If Not tempMax = intALL(0) Then
                            tempSecond = intALL(0)
                            tempMaxBaseIndex = "T"
                        End If

                        If Not tempMax = intALL(1) And intALL(1) > tempSecond Then
                            tempSecond = intALL(1)
                            tempMaxBaseIndex = "G"
                        End If

                        If Not tempMax = intALL(2) And intALL(2) > tempSecond Then
                            tempSecond = intALL(2)
                            tempMaxBaseIndex = "C"
                        End If

                        If Not tempMax = intALL(3) And intALL(3) > tempSecond Then
                            tempSecond = intALL(3)
                            tempMaxBaseIndex = "A"
                        End If
                        strType = strType & tempMaxBaseIndex
                        '------------------------------------
                        If tempSecond > CInt(tempMax * 0.4) Then

                            ' These are the IUPAC codes for two bases (M for A/C, R for A/G, W for
                            ' A/T, S for C/G, Y for C/T, K for G/T), printed in red. Either order
                            ' of the pair matches.
                            Select Case strType
                                Case "AC", "CA"
                                    gs.DrawString("M", ftnt, fntR, SeqPointX, 20)
                                Case "AG", "GA"
                                    gs.DrawString("R", ftnt, fntR, SeqPointX, 20)
                                Case "AT", "TA"
                                    gs.DrawString("W", ftnt, fntR, SeqPointX, 20)
                                Case "CG", "GC"
                                    gs.DrawString("S", ftnt, fntR, SeqPointX, 20)
                                Case "CT", "TC"
                                    gs.DrawString("Y", ftnt, fntR, SeqPointX, 20)
                                Case "GT", "TG"
                                    gs.DrawString("K", ftnt, fntR, SeqPointX, 20)
                            End Select

                        Else
                            ' When one base clearly dominates, the stored letter is printed in red
                            ' and strType is cut to the top letter alone.
                            gs.DrawString(Chr(BasePoint.Y), ftnt, fntR, SeqPointX, 20)
                            strType = strType.Substring(0, 1)
                        End If

                        ' Every base in the allele region gets a red vertical marker from y = 50
                        ' to the bottom, four pixels right of its letter.
                        gs.DrawLine(Pens.Red, SeqPointX + 4, 50, SeqPointX + 4, P1.Height)
                        intBase = intBase - 1

                    Else
                        gs.DrawString(Chr(BasePoint.Y), ftnt, fntB, SeqPointX, 20)
                    End If
                    ' After the last base, BasePoint stays on an entry whose X has already been
                    ' passed, so no further labels are drawn.
                    i2 = i2 + 1
                    If i2 < colPBase.Count Then

                        BasePoint = colPBase(i2.ToString())

                    End If
                End If
            Catch ex As Exception
            End Try
            i = i + 1
            SeqPointX = SeqPointX + 2

            ' The loop stops when the next sample would pass EndP or come within 10 of the array's
            ' end. For end 150, the last segment drawn runs from sample 149 to 150.
            If i + 1 > ImageArray.GetUpperBound(1) - 10 Or i + 1 > EndP Then
                Exit For
            End If
        Next
        ' Only the drawing tools are released here. The bitmap goes back to the caller.
        gs.Dispose()
        ftnt.Dispose() : fntB.Dispose() : fntR.Dispose() : SBrush.Dispose()
        R_redPen1.Dispose() : R_bluePen1.Dispose() : R_blackPen1.Dispose() : R_greenPen1.Dispose()
        R_redPen2.Dispose() : R_bluePen2.Dispose() : R_blackPen2.Dispose() : R_greenPen2.Dispose()
        Return bmpImage
    End Function

    ''' <summary>
    ''' Draws the trace as one continuous strip cut into bitmaps each P1.Width wide, labels every
    ''' base, draws optional base or scan ticks and average lines, then places the first three
    ''' bitmaps in the panels.
    ''' </summary>
    Private Sub DrawPlot(ByVal StartPoint As Integer, ByVal EndPoint As Integer)
        Dim i1, iEnd, i As Integer
        Dim pixel, picIndex As Integer 'loop count over 2 pixcels
        Dim i2 As Integer
        Dim max As Integer
        Dim BasePoint As Point
        Dim rectSource As Rectangle

        Dim scale As Single

        Dim SBrush As SolidBrush
        Dim bScanTicks As Boolean   'Draw with scan number ticks
        Dim bBaseTicks As Boolean   'Draw with base number ticks

        Dim fntB As SolidBrush
        Dim fntR As SolidBrush
        Dim ftnt As Font

        Dim gs As Graphics
        Dim indexCount As Integer

        Dim R_redPen1 As Pen
        Dim R_bluePen1 As Pen
        Dim R_blackPen1 As Pen
        Dim R_greenPen1 As Pen
        Dim shiftCount As Integer

        Dim R_redPen2 As Pen = New Pen(Color.Red, 2)
        Dim R_bluePen2 As Pen = New Pen(Color.Blue, 2)
        Dim R_blackPen2 As Pen = New Pen(Color.Black, 2)
        Dim R_greenPen2 As Pen = New Pen(Color.Green, 2)

        R_greenPen1 = New Pen(Color.Green, 1)
        R_blackPen1 = New Pen(Color.Black, 1)
        R_bluePen1 = New Pen(Color.Blue, 1)
        R_redPen1 = New Pen(Color.Red, 1)

        R_redPen1.DashStyle = Drawing2D.DashStyle.Dot
        R_bluePen1.DashStyle = Drawing2D.DashStyle.Dot
        R_blackPen1.DashStyle = Drawing2D.DashStyle.Dot
        R_greenPen1.DashStyle = Drawing2D.DashStyle.Dot

        Dim intALL() As Integer, tempMaxBaseIndex As String, tempSecond, tempMax As Integer

        i1 = StartPoint
        iEnd = EndPoint
        bThisway = True


        ' scale ends as the largest of lA, lT, lG and lC, starting from 0.
        If scale < lA Then
            scale = lA
        End If
        If scale < lT Then
            scale = lT
        End If

        If scale < lG Then
            scale = lG
        End If
        If scale < lC Then
            scale = lC

        End If

        ' The passed start and end are overwritten here, so every call draws from sample 0 to the
        ' array's last index.
        i1 = 0
        iEnd = ImageArray.GetUpperBound(1)
        '------------------------------------input BITMAP config
        ftnt = New System.Drawing.Font("Arial", 8) 'design thing
        fntB = New System.Drawing.SolidBrush(System.Drawing.Color.Black) 'design thing
        fntR = New System.Drawing.SolidBrush(System.Drawing.Color.Red) 'design thing

        indexCount = 0
        ' Base ticks take precedence: when both menu items are checked, only base ticks are drawn.
        bScanTicks = miScan.Checked
        bBaseTicks = miBase.Checked
        ReDim intALL(3)

        ' Each bitmap holds P1.Width / 2 samples. Assigning the Double rounds to the nearest
        ' integer, with halves going to the even one, so 6100 samples in 600-pixel panels give
        ' 20.33 + 0.5, which becomes 21 bitmaps. The minimum of three fills all three panels.
        shiftCount = (iEnd - i1) / (P1.Width / 2) + 0.5

        If shiftCount < 3 Then
            shiftCount = 3
        End If

        SBrush = New SolidBrush(Color.White)
        rectSource.X = 0
        rectSource.Y = 0
        rectSource.Width = P1.Width
        rectSource.Height = P1.Height

        ' The previous drawing's bitmaps are released once the panels show the new ones.
        Dim old() As Bitmap = bmpImages
        ReDim bmpImages(shiftCount - 1)

        For i2 = 0 To shiftCount - 1
            bmpImages(i2) = New Bitmap(P1.Width, P1.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
        Next
        max = P1.Height
        If scale = 0 Then
            scale = 1
        End If

        ' sScale is computed only while it is 0, so a value set by an earlier call is kept. The
        ' top 30 pixels are left for labels: a height of 330 and a scale of 1500 give 0.2.
        If sScale = 0 Then sScale = (P1.Height - 30) / scale

        i = i1
        ' shiftCount now counts samples for the scan ticks.
        shiftCount = 0
        i2 = 0

        If i >= 0 Then 'keep point of seek base
            For indexCount = 0 To colPBase.Count - 1

                BasePoint = colPBase(indexCount.ToString())

                If BasePoint.X >= i Then
                    Exit For
                End If
            Next
        End If

        ' k aligns base ticks to multiples of 10: a tick fires when k reaches 11 and is labelled
        ' indexCount - 1. For example, indexCount 17 gives CInt(1.2) = 1 and k = 7; four bases
        ' later k is 11, indexCount is 21, and the label reads 20.
        Dim k As Integer = indexCount - CInt((indexCount - 5) / 10) * 10

        For picIndex = 0 To bmpImages.GetUpperBound(0)
            ' i2 is the x position and restarts for each bitmap, while i carries on, so each
            ' bitmap continues the trace where the previous one stopped.
            i2 = 0

            gs = Graphics.FromImage(bmpImages(picIndex))
            gs.FillRectangle(SBrush, rectSource)

            ' This loop runs P1.Width \ 2 + 1 times per bitmap, two pixels per sample.
            For pixel = 0 To P1.Width \ 2
                gs.DrawLine(R_redPen2, i2, max - CInt(ImageArray(0, i) * sScale), i2 + 2, max - CInt(ImageArray(0, i + 1) * sScale))
                gs.DrawLine(R_blackPen2, i2, max - CInt(ImageArray(1, i) * sScale), i2 + 2, max - CInt(ImageArray(1, i + 1) * sScale))
                gs.DrawLine(R_bluePen2, i2, max - CInt(ImageArray(2, i) * sScale), i2 + 2, max - CInt(ImageArray(2, i + 1) * sScale))
                gs.DrawLine(R_greenPen2, i2, max - CInt(ImageArray(3, i) * sScale), i2 + 2, max - CInt(ImageArray(3, i + 1) * sScale))

                Try
                    If BasePoint.X = i Then
                        '------------------------------------
                        '------------------------------------ASCII Startpoint N GetMaxValues
                        intALL(0) = Maxium_Intensity(0, i + 2, 1)
                        intALL(1) = Maxium_Intensity(1, i + 2, 1)
                        intALL(2) = Maxium_Intensity(2, i + 2, 1)
                        intALL(3) = Maxium_Intensity(3, i + 2, 1)
                        '------------------------------------Get Max Base
                        tempMax = intALL(0)
                        tempMaxBaseIndex = "T"

                        If intALL(1) > tempMax Then
                            tempMax = intALL(1)
                            tempMaxBaseIndex = "G"
                        End If

                        If intALL(2) > tempMax Then
                            tempMax = intALL(2)
                            tempMaxBaseIndex = "C"
                        End If

                        If intALL(3) > tempMax Then
                            tempMax = intALL(3)
                            tempMaxBaseIndex = "A"
                        End If

                        strType = tempMaxBaseIndex
                        '------------------------------------Calculate Rank of SecondMax
                        tempSecond = 0
                        If Not tempMax = intALL(0) Then
                            tempSecond = intALL(0)
                            tempMaxBaseIndex = "T"
                        End If

                        If Not tempMax = intALL(1) And intALL(1) > tempSecond Then
                            tempSecond = intALL(1)
                            tempMaxBaseIndex = "G"
                        End If

                        If Not tempMax = intALL(2) And intALL(2) > tempSecond Then
                            tempSecond = intALL(2)
                            tempMaxBaseIndex = "C"
                        End If

                        If Not tempMax = intALL(3) And intALL(3) > tempSecond Then
                            tempSecond = intALL(3)
                            tempMaxBaseIndex = "A"
                        End If
                        strType = strType & tempMaxBaseIndex
                        '------------------------------------
                        If tempSecond > CInt(tempMax * 0.6) Then

                            Select Case strType
                                Case "AC", "CA"
                                    ' The code's character replaces the stored base letter in Y.
                                    BasePoint.Y = Asc("M")
                                    gs.DrawString("M", ftnt, fntR, i2, 20)
                                Case "AG", "GA"
                                    BasePoint.Y = Asc("R")
                                    gs.DrawString("R", ftnt, fntR, i2, 20)
                                Case "AT", "TA"
                                    BasePoint.Y = Asc("W")
                                    gs.DrawString("W", ftnt, fntR, i2, 20)
                                Case "CG", "GC"
                                    BasePoint.Y = Asc("S")
                                    gs.DrawString("S", ftnt, fntR, i2, 20)
                                Case "CT", "TC"
                                    BasePoint.Y = Asc("Y")
                                    gs.DrawString("Y", ftnt, fntR, i2, 20)
                                Case "GT", "TG"
                                    BasePoint.Y = Asc("K")
                                    gs.DrawString("K", ftnt, fntR, i2, 20)
                            End Select
                            ' A Collection item cannot be replaced in place, so the entry is
                            ' removed and added again under the same key. All lookups go by key,
                            ' so its new position at the end does no harm.
                            colPBase.Remove(indexCount.ToString)
                            colPBase.Add(BasePoint, indexCount.ToString, Nothing, Nothing)
                            ' In this overload, only ambiguity calls get the red marker.
                            gs.DrawLine(Pens.Red, i2 + 4, 50, i2 + 4, P1.Height)

                        Else
                            ' A dominant single base is printed in black from the stored letter.
                            gs.DrawString(Chr(BasePoint.Y), ftnt, fntB, i2, 20)
                            strType = strType.Substring(0, 1)
                        End If

                        indexCount = indexCount + 1
                        k = k + 1

                        If indexCount < colPBase.Count Then

                            BasePoint = colPBase(indexCount.ToString())

                        End If
                    End If

                    ' Tick lines run from the bottom up to y = 30, with the number at y = 5, above
                    ' the base letters at y = 20.
                    If bBaseTicks Then
                        If k = 11 Then

                            k = 1

                            gs.DrawLine(Pens.Black, i2, bmpImages(0).Height, i2, 30)
                            gs.DrawString((indexCount - 1).ToString, ftnt, fntB, i2, 5)
                        End If

                    ElseIf bScanTicks Then
                        shiftCount = shiftCount + 1
                        ' The counter reaches 101 at sample 100, so ticks fall at samples 100,
                        ' 200, and so on, each labelled with its sample index.
                        If shiftCount = 101 Then
                            shiftCount = 1
                            gs.DrawLine(Pens.Black, i2, bmpImages(0).Height, i2, 30)

                            gs.DrawString(i.ToString, ftnt, fntB, i2, 5)
                        End If
                    End If
                Catch ex1 As Exception
                End Try

                i = i + 1
                i2 = i2 + 2

                ' Stops 100 samples before the end or at iEnd; Exit For leaves only this bitmap's
                ' loop.
                If i + 1 > ImageArray.GetUpperBound(1) - 100 Or i + 1 > iEnd Then
                    Exit For
                End If

            Next

            '------------------------------------Display Average Line inside screen without any indexing
            If bDraw_Average Then
                ' The dotted average lines use the channel colours (A green, C blue, G black, T
                ' red) and span the full width of every bitmap, drawn over the trace.
                gs.DrawLine(R_greenPen1, 0, max - CInt(Me.lngAveA * sScale), bmpImages(0).Width, max - CInt(Me.lngAveA * sScale))
                gs.DrawLine(R_bluePen1, 0, max - CInt(Me.lngAveC * sScale), bmpImages(0).Width, max - CInt(Me.lngAveC * sScale))
                gs.DrawLine(R_blackPen1, 0, max - CInt(Me.lngAveG * sScale), bmpImages(0).Width, max - CInt(Me.lngAveG * sScale))
                gs.DrawLine(R_redPen1, 0, max - CInt(Me.lngAveT * sScale), bmpImages(0).Width, max - CInt(Me.lngAveT * sScale))
            End If
            gs.Dispose()
        Next

        ' Bitmaps past the third stay in bmpImages.
        If bmpImages.GetUpperBound(0) >= 2 Then
            ' With at least three bitmaps, P1, P2 and P3 show the first three in order.
            P1.Image = bmpImages(0)
            P2.Image = bmpImages(1)
            P3.Image = bmpImages(2)

        ElseIf bmpImages.GetUpperBound(0) = 2 Then
            P1.Image = bmpImages(0)
            P2.Image = bmpImages(1)
            P3.Image = Nothing
        ElseIf bmpImages.GetUpperBound(0) = 1 Then
            P1.Image = bmpImages(0)
            P2.Image = Nothing
            P3.Image = Nothing
        End If
        PicImage = 0
        If old IsNot Nothing Then Array.ForEach(old, Sub(bm As Bitmap) bm.Dispose())
        ' bmpImages is left alive because the panels display its bitmaps. Only the drawing tools
        ' are released.
        ftnt.Dispose() : fntB.Dispose() : fntR.Dispose() : SBrush.Dispose()
        R_redPen1.Dispose() : R_bluePen1.Dispose() : R_blackPen1.Dispose() : R_greenPen1.Dispose()
        R_redPen2.Dispose() : R_bluePen2.Dispose() : R_blackPen2.Dispose() : R_greenPen2.Dispose()

    End Sub

#End Region

End Class
