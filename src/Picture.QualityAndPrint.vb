Option Strict Off
Option Explicit On
Imports System.IO


Partial Public Class Picture
	Inherits System.Windows.Forms.Form

	' New Function to try to determine the Base pair.
	' We are going to try to setup a Base pair version of the probabilities.
	' A new Probability Quality number is being set up here

	Private Sub BP_Prob(ByVal col As Collection, ByVal N_Distance(,) As Integer)
		' Create a Base Pair variable that would allow us to fix the given probabilty quality number

		Dim P_Width As Integer
		Dim BP_BASE As BasePair
		Dim BP(6) As BasePair
		Dim BPTemP(6) As BasePair
		Dim a(3) As Integer
		Dim atemp(3) As Integer
		Dim i As Integer
		Dim j As Integer
		Dim BasePair_Score As Integer
		Dim BasePair_Score_Temp As Integer
		Dim Smooth_Score As Single
		Dim Max_Peak3Ratio, Max_Peak7Ratio, Max_SpaceRatio As Single
		Dim iCount As Integer
		Dim l As Integer
		Dim lastpoint As Point
		Dim q As Point

		lastpoint = New Point() ' Make a new point
		colProb = New Collection

		For iCount = 0 To col.Count - 1 ' Loop from zero to the last available Entries in the collection

			q = col.Item(iCount.ToString) ' Make a point called q and assign it the value of the col item it's pointing to.
			' Make a new BasePair instance
			BP_BASE = New BasePair(0.5)
			BP_BASE.Distance = N_Distance(0, iCount) ' Set the distance between the previous BasePair and the new one.
			BP_BASE.X = q.X                          ' Place the X coordinate of the new BasepPair
			BP_BASE.Y = q.Y

			a(0) = Maxium_Intensity(0, BP_BASE.X, 2) ' Update with the Maxium Intensity for each scan for the BasePair
			a(1) = Maxium_Intensity(1, BP_BASE.X, 2)
			a(2) = Maxium_Intensity(2, BP_BASE.X, 2)
			a(3) = Maxium_Intensity(3, BP_BASE.X, 2)

			' Channel order is fixed: 0 is T, 1 is G, 2 is C, 3 is A, the same mapping DrawPlot
			' uses. q.Y holds the character code of the call.
			Select Case q.Y
				Case Asc("A")
					BP_BASE.PeakIndex = 3
					BP_BASE.PeakHeight = a(3)
				Case Asc("C")
					BP_BASE.PeakIndex = 2
					BP_BASE.PeakHeight = a(2)
				Case Asc("G")
					BP_BASE.PeakIndex = 1
					BP_BASE.PeakHeight = a(1)
				Case Asc("T")
					BP_BASE.PeakIndex = 0
					BP_BASE.PeakHeight = a(0)
				Case Asc("N")
					' Perform analysis to determin the Base Pair Peak Height
					Array.Copy(a, atemp, 4)
					Array.Sort(atemp)
					j = atemp(3)
					' Ties go to the first match in the order T, G, C, A.
					If j = a(0) Then
						BP_BASE.PeakIndex = 0
						BP_BASE.PeakHeight = a(0)
						BP_BASE.Y = 84
					ElseIf j = a(1) Then
						BP_BASE.PeakIndex = 1
						BP_BASE.PeakHeight = a(1)
						BP_BASE.Y = 71
					ElseIf j = a(2) Then
						BP_BASE.PeakIndex = 2
						BP_BASE.PeakHeight = a(2)
						BP_BASE.Y = 67
					ElseIf j = a(3) Then
						BP_BASE.PeakIndex = 3
						BP_BASE.PeakHeight = a(3)
						BP_BASE.Y = 65
					End If
					' Adding 32 turns the uppercase code into lowercase, so a base called N is
					' drawn in red by pb_Print. Point is a structure, so the changed copy must
					' replace the stored entry under the same key.
					q.Y = BP_BASE.Y + 32
					col.Remove(iCount.ToString)
					col.Add(q, iCount.ToString)
			End Select


			Array.Copy(a, atemp, 4)
			' Sorting a in place puts the second-tallest height in a(2); atemp keeps channel order
			' to find its channel. On equal heights the lowest matching channel wins, which can be
			' the main peak's channel.
			Array.Sort(a)
			l = a(2)
			If l = atemp(0) Then
				BP_BASE.SecondPeakIndex = 0
			ElseIf l = atemp(1) Then
				BP_BASE.SecondPeakIndex = 1
			ElseIf l = atemp(2) Then
				BP_BASE.SecondPeakIndex = 2
			ElseIf l = atemp(3) Then
				BP_BASE.SecondPeakIndex = 3
			End If
			BP_BASE.SecondPeakHeight = a(2)


			' lastpoint starts at X 0, so the first base's Space is its own scan position.
			BP_BASE.Space = q.X - lastpoint.X
			lastpoint = q
			BP_BASE.Key = iCount.ToString

			' How to Calculate Characteristics of the Base Pair prior to insertion into the collections.
			If iCount > 6 Then
				' BP(0) is about to be shifted out, so it is stored now; this keeps colProb keyed
				' and ordered 0 to n-1.
				colProb.Add(BP(0), BP(0).Key)
			End If


			' Move the current base pair into the BPTemP array
			BPTemP(0) = BP(1)
			' These copies shift the window left. After the first pass BP and BPTemP are the same
			' array, because BP = BPTemP copies the reference; the shift still works only because
			' each slot is read before it is overwritten, in ascending order.
			BPTemP(1) = BP(2)
			BPTemP(2) = BP(3)
			BPTemP(3) = BP(4)
			BPTemP(4) = BP(5)
			BPTemP(5) = BP(6)
			BPTemP(6) = BP_BASE
			' Move the BPTemp array information back into the base pair
			BP = BPTemP
			' Create a new class that will contain the Base Characteristics.
			' Pass that class into a collection of BasePairs
			' The aim of the problem is to let us be able to determin BasePair Quality.


			If iCount > 5 Then ' We want to start comparing
				' The algorithm in accordance to 7 Base Pairs.
				i = 0
				' The window is full from the seventh base on. Over its seven bases this finds the
				' lowest main peak, the highest second peak and the widest and narrowest spacing;
				' results are stored on the middle base BP(3).
				BasePair_Score = 1000000 ' First Peak Height starts here
				BasePair_Score_Temp = 0  ' Second Peak Height
				P_Width = 0			   ' The distance between the Base Pair peaks.
				l = 1000000
				Do
					If BasePair_Score > BP(i).PeakHeight Then
						BasePair_Score = BP(i).PeakHeight
					End If
					If BasePair_Score_Temp < BP(i).SecondPeakHeight Then
						BasePair_Score_Temp = BP(i).SecondPeakHeight
					End If
					If P_Width < BP(i).Space Then
						P_Width = BP(i).Space
					End If
					If l > BP(i).Space Then
						l = BP(i).Space
					End If
					i += 1
				Loop Until i > 6
				' Guards the division below against a zero peak height.
				If BasePair_Score = 0 Then
					BasePair_Score = 1
				End If
				' Example: spacings 10 to 14 give 10 / 14 = 0.71; a lowest main peak of 400 with a
				' highest second peak of 100 gives Peak7Ratio 0.25.
				BP(3).SpaceRatio = l / P_Width
				BP(3).Peak7Ratio = BasePair_Score_Temp / BasePair_Score
				If Max_SpaceRatio < BP(3).SpaceRatio Then
					Max_SpaceRatio = BP(3).SpaceRatio
				End If
				If Max_Peak7Ratio < BP(3).Peak7Ratio Then
					Max_Peak7Ratio = BP(3).Peak7Ratio
				End If

				BasePair_Score = 1000000
				BasePair_Score_Temp = 0  ' Initialize to zero.
				P_Width = 0
				l = 1000000
				i = 4
				Do
					If BasePair_Score > BP(i).PeakHeight Then
						BasePair_Score = BP(i).PeakHeight
					End If
					If BasePair_Score_Temp < BP(i).SecondPeakHeight Then
						BasePair_Score_Temp = BP(i).SecondPeakHeight
					End If
					If P_Width > BP(i).Space Then
						P_Width = BP(i).Space
					End If
					If l < BP(i).Space Then
						BasePair_Score = BP(i).Space
					End If
					i += 1
				Loop Until i > 6
				If BasePair_Score = 0 Then
					BasePair_Score = 1
				End If
				BP(5).Peak3Ratio = BasePair_Score_Temp / BasePair_Score
				If Max_Peak3Ratio < BP(5).Peak3Ratio Then
					Max_Peak3Ratio = BP(5).Peak3Ratio
				End If
			ElseIf iCount > 1 Then
				' From the third base on, BP(4) to BP(6) hold the last three bases, so a
				' three-base ratio is taken before the seven-base window fills.
				BasePair_Score = 1000000
				BasePair_Score_Temp = 0  ' Initialize to zero.
				i = 4
				Do
					If BasePair_Score > BP(i).PeakHeight Then
						BasePair_Score = BP(i).PeakHeight
					End If
					If BasePair_Score_Temp < BP(i).SecondPeakHeight Then
						BasePair_Score_Temp = BP(i).SecondPeakHeight
					End If
					i += 1
				Loop Until i > 6
				If BasePair_Score = 0 Then
					BasePair_Score = 1
				End If
				BP(5).Peak3Ratio = BasePair_Score_Temp / BasePair_Score
				If Max_Peak3Ratio < BP(5).Peak3Ratio Then
					Max_Peak3Ratio = BP(5).Peak3Ratio
				End If
			End If

		Next

		' We need to add the final two Base Pairs into the BP collection.
		If BP(0) IsNot Nothing Then colProb.Add(BP(0), BP(0).Key)
		' With fewer than seven entries in col the first window slots are still empty and skipped.
		If BP(1) IsNot Nothing Then colProb.Add(BP(1), BP(1).Key)
		If BP(2) IsNot Nothing Then colProb.Add(BP(2), BP(2).Key)
		If BP(3) IsNot Nothing Then colProb.Add(BP(3), BP(3).Key)
		If BP(4) IsNot Nothing Then colProb.Add(BP(4), BP(4).Key)
		If BP(5) IsNot Nothing Then colProb.Add(BP(5), BP(5).Key)
		colProb.Add(BP(6), BP(6).Key)


		' Finished creating the BP collection, we now need to start calculating overall Quality and Quality smoothened.
		' Initialize all of the BasepPairs within the arrays so that they are where they should be.
		Dim Scores(CInt(BP(6).Key)) As Single
		' Scores has one slot per base, since BP(6) holds the last key.
		For iCount = 0 To colProb.Count - 1
			BP_BASE = colProb.Item(iCount.ToString)
			Scores(iCount) = BP_BASE.AverageScore
		Next

		' So we start with a simple mean algorithm, but this will be modified.
		Dim High, low As Integer
		' The window around base i runs from i - 8 to i + 9 in the middle of the trace; for the
		' first nine bases it starts at 0, and near the end High shrinks so it stops at the last
		' index. Example with last index 99: at i = 95 the window is 87 to 99.
		low = 1
		High = 9
		For i = 0 To Scores.GetUpperBound(0)
			BP_BASE = colProb.Item(i.ToString)
			If i < 9 Then
				low -= 1
			End If
			If i + 9 > Scores.GetUpperBound(0) Then
				High = Scores.GetUpperBound(0) - i
			End If
			For j = i + low To i + High
				Smooth_Score += Scores(j) ' Add the values
			Next
			' Find the average.
			Smooth_Score = Smooth_Score / (High - low + 1)
			BP_BASE.SmoothScore = Smooth_Score
			Smooth_Score = 0
		Next

		For iCount = 0 To colProb.Count - 1
			BP_BASE = colProb.Item(iCount.ToString)
			Scores(iCount) = BP_BASE.SmoothScore
		Next

		' The quality is the highest smoothed score in the window.
		low = 1
		' Same window as above. Smooth_Score starts at 0, so a window of negative scores yields a
		' quality of 0.
		High = 9
		For i = 0 To Scores.GetUpperBound(0)
			BP_BASE = colProb.Item(i.ToString)
			If i < 9 Then
				low -= 1
			End If
			If i + 9 > Scores.GetUpperBound(0) Then
				High = Scores.GetUpperBound(0) - i
			End If
			For j = i + low To i + High
				If Scores(j) > Smooth_Score Then
					Smooth_Score = Scores(j)
				End If
			Next
			BP_BASE.Quality = Smooth_Score
			Smooth_Score = 0
		Next


	End Sub

	Private Sub TracePrint(ByVal pd As Printing.PrintDocument)

		' Clearing bFirstPage makes later pages keep intStartp instead of restarting at scan 0.
		bFirstPage = False

		Dim pageRectangle As Rectangle = pd.DefaultPageSettings.Bounds

		' One scan per pixel column, leaving 50 on each side. Each panel is 100 high; example:
		' page height 1100 gives CInt(10.35) - 1 = 9 panels.
		intScansPerPanelp = pageRectangle.Width - 100
		intPanelsPerPagep = CInt((pageRectangle.Height - 15 - 50) / 100) - 1

		intStartp = 0
		intEndp = ImageArray.GetUpperBound(1)

		' The above code is the general code to change the printing coordiantes
		' so that we can calculated based on the the document print settings.
	End Sub

	Private Sub pb_Print(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)

		Dim SolidBrush1 As New SolidBrush(Color.Black)
		Dim SolidBrush2 As New SolidBrush(Color.Red)

		Dim g1 As Graphics
		Dim f1 As New Font("Arial", 7)
		Dim i1, PixelX, iBase As Integer
		Dim PanelX, PanelY As Integer
		Dim bScanTicks As Boolean

		iBase = 0

		bScanTicks = miScan.Checked

		Dim bBaseTicks As Boolean
		bBaseTicks = miBase.Checked

		' Note the printing Code below:
		' The advantage to using the print code below is that it will calculate the actual dimensions
		' For a given print page.  So instead of trying to use my printing code I should use the PrintPage
		' commands.
		pd = Nothing
		pd = New Drawing.Printing.PrintDocument()
		pd.DefaultPageSettings = e.PageSettings

		Dim ymax_i As Integer

		' bFirstPage must be set before printing starts so the first page resets the layout and the
		' start scan.
		If bFirstPage Then
			TracePrint(pd)
		End If


		' To determine the maximum vertical scale.
		Dim iCounter As Integer

		For iCounter = 0 To 3
			For i1 = intStartp To intEndp
				' The last 500 scans are never measured or drawn, matching the exit tests below.
				If i1 > ImageArray.GetUpperBound(1) - 500 Then
					Exit For
				End If
				If ymax_i < ImageArray(iCounter, i1) Then
					ymax_i = ImageArray(iCounter, i1)
				End If
			Next i1
		Next
		Dim yscaling As Single
		' Scales the tallest peak on the page to the 100-high panel.
		yscaling = 100 / ymax_i

		i1 = intStartp
		' ymax_i is reused from here on as the baseline of the current panel.
		ymax_i = 165

		iCounter = 0
		Dim P As Point

		' Initialize to the list of base pairs at point P.
		' The variable above and at this point is being initialized before the print code because
		' of a bug that I found during earlier debugging of the whole system.
		If i1 >= 0 Then
			For iBase = 0 To colPBase.Count - 1
				P = colPBase.Item(iBase.ToString)
				If P.X >= i1 Then
					Exit For
				End If
			Next
		End If


		' Aligns the base counter so ticks fall on every tenth base number. Example: iBase 23 gives
		' intBaseTick 3; eight bases later intBaseTick reaches 11 and the tick is labelled 30.
		intBaseTick = iBase - CInt((iBase - 5) / 10) * 10
		intPage += 1


		Dim penr As Pen = New Pen(Color.Red, 1)
		Dim penb As Pen = New Pen(Color.Blue, 1)
		Dim penk As Pen = New Pen(Color.Black, 1)
		Dim peng As Pen = New Pen(Color.Green, 1)

		' print a call to draw a line to a graphics object
		g1 = e.Graphics

		Dim t As String

		' With no backslash, LastIndexOf gives -1 and the whole name is kept.
		t = strDataFile.Substring(strDataFile.LastIndexOf("\") + 1)

		' print a character string to the image
		g1.DrawString("Page " & intPage & " of sequence from file " & t, f1, SolidBrush1, 65, 55)

		' Panels are the block of scans fitting on a line.
		For PanelY = 0 To intPanelsPerPagep - 1
			' Starting point of Scans in a panel
			PixelX = 50 ' First scan location
			g1.DrawRectangle(penk, 50, ymax_i - 100, intScansPerPanelp, 100)
			For PanelX = 0 To intScansPerPanelp
				'intScansPerPanel is the number of bases per scan to be printed
				' Exception handling needs to be worked on.

				g1.DrawLine(penr, PixelX, ymax_i - CInt(ImageArray(0, i1) * yscaling), PixelX + 1, ymax_i - CInt(ImageArray(0, i1 + 1) * yscaling))
				g1.DrawLine(penk, PixelX, ymax_i - CInt(ImageArray(1, i1) * yscaling), PixelX + 1, ymax_i - CInt(ImageArray(1, i1 + 1) * yscaling))
				g1.DrawLine(penb, PixelX, ymax_i - CInt(ImageArray(2, i1) * yscaling), PixelX + 1, ymax_i - CInt(ImageArray(2, i1 + 1) * yscaling))
				g1.DrawLine(peng, PixelX, ymax_i - CInt(ImageArray(3, i1) * yscaling), PixelX + 1, ymax_i - CInt(ImageArray(3, i1 + 1) * yscaling))
				' A failed collection lookup only skips the label; the trace keeps drawing.
				Try
					If P.X = i1 Then
						Select Case P.Y
							Case Asc("A"), Asc("C"), Asc("G"), Asc("T")
								g1.DrawString(Chr(P.Y), f1, SolidBrush1, PixelX, ymax_i - 90)
							Case Else
								g1.DrawString(Chr(P.Y), f1, SolidBrush2, PixelX, ymax_i - 90)
						End Select
						iBase += 1
						If iBase <= colPBase.Count - 1 Then ' error catch here
							P = colPBase.Item(iBase.ToString)
						End If
						intBaseTick += 1 ' Increment the base tick counter
					End If
				Catch ex As Exception
				End Try
				' First Type of irregularity
				' Type 1 column index counter
				If bBaseTicks Then ' Basepairs go every 10th base
					If intBaseTick = 11 Then
						intBaseTick = 1
						g1.DrawLine(Pens.Black, PixelX, ymax_i, PixelX, ymax_i - 99)
						g1.DrawString((iBase - 1).ToString, f1, SolidBrush1, PixelX, ymax_i - 99)
					End If
				ElseIf bScanTicks Then
					' Type 2 Column indexing
					' Every 100th base goes we detect a column
					intScanTick += 1
					' intScanTick is a field and is not reset between pages, so the every-100-scan
					' ticks continue across pages.
					If intScanTick = 101 Then
						intScanTick = 1
						g1.DrawLine(Pens.Black, PixelX, ymax_i, PixelX, ymax_i - 99)
						g1.DrawString(i1.ToString, f1, SolidBrush1, PixelX, ymax_i - 99)
					End If
				End If
				i1 += 1
				PixelX += 1
				If i1 + 1 > ImageArray.GetUpperBound(1) - 500 Or i1 + 1 > intEndp Then
					Exit For
				End If
			Next PanelX
			iCounter += 1
			ymax_i += 100
			If i1 + 1 > ImageArray.GetUpperBound(1) - 500 Or i1 + 1 > intEndp Then
				Exit For
			End If
		Next PanelY
		' HasMorePages is set only when every panel on the page was filled; a page that ends early
		' leaves it False. intStartp carries the next start scan to the next page.
		If intPanelsPerPagep = iCounter Then
			If (i1 + 1 > ImageArray.GetUpperBound(1) - 500 Or i1 + 1 > intEndp) Then
				e.HasMorePages = False
			Else
				e.HasMorePages = True
			End If
			intStartp = i1
			iCounter = 0
			ymax_i = 100
		End If
		SolidBrush1.Dispose() : SolidBrush2.Dispose() : f1.Dispose()
		penr.Dispose() : penb.Dispose() : penk.Dispose() : peng.Dispose()

	End Sub

	' Draws the bitmap image
	' ImageArray contains the gel dat
	' StartPoint: Start of the region to be plotted
	' EndPoint: End of the region to be plotted
	' StartSeq: Beginning of the sequence to be displayed
	' Filename: Filename of the image file
	Private Sub DrawPlot(ByVal StartPoint As Integer, ByVal EndPoint As Integer, ByVal StartSeq As String, ByVal EndSeq As String, ByVal AlleleA As String, ByVal AlleleB As String, ByVal Offset As Integer, ByVal Filename As String)

		Dim bmp As Bitmap
		Dim SolidBrush1 As New SolidBrush(Color.Black)
		Dim SolidBrush2 As New SolidBrush(Color.Red)
		Dim SolidBrush4 As New SolidBrush(Color.White)
		Dim f1 As New Font("Arial", 8)
		Dim i1, j1 As Integer
		Dim na As Integer
		Dim maxh As Integer
		Dim PanelY As Integer
		Dim PeakHC, PeakHT As Integer
		Dim SeqCounter1 As Integer
		Dim SeqCounter2 As Integer
		Dim StartLen As Integer
		Dim PeakX As Integer
		Dim Peaks() As Integer
		Dim t As String

		' Define the pens that will be used for the drawing code.
		Dim penr As Pen = New Pen(Color.Red, 2)
		Dim penb As Pen = New Pen(Color.Blue, 2)
		Dim penk As Pen = New Pen(Color.Black, 2)
		Dim peng As Pen = New Pen(Color.Green, 2)
		Dim PenR2 As Pen = New Pen(Color.Red, 1)
		Dim PenB2 As Pen = New Pen(Color.Blue, 1)
		Dim Pen2 As Pen = New Pen(Color.Black, 1)
		Dim PenG2 As Pen = New Pen(Color.Green, 1)

		PenR2.DashStyle = Drawing2D.DashStyle.Dot
		PenB2.DashStyle = Drawing2D.DashStyle.Dot
		Pen2.DashStyle = Drawing2D.DashStyle.Dot
		PenG2.DashStyle = Drawing2D.DashStyle.Dot

		' Initialize the Peaks to 0
		ReDim Peaks(3)

		' Starting point in datablock, make sure it is > 1 and <
		' last point in datablock
		Try
			' If ImageArray is Nothing, GetUpperBound throws and nothing is drawn.
			SeqCounter1 = StartPoint
			If SeqCounter1 < 0 Or SeqCounter1 > ImageArray.GetUpperBound(1) Then
				SeqCounter1 = 0
			End If
		Catch ex As Exception
			Exit Sub
		End Try

		' End point in datablock, make sure it is > 1 and <
		' last point in datablock
		Try
			SeqCounter2 = EndPoint
			If SeqCounter2 < 1 Or SeqCounter2 > ImageArray.GetUpperBound(1) Then
				SeqCounter2 = ImageArray.GetUpperBound(1)
			End If
		Catch ex As Exception
			Exit Sub
		End Try

		' Reversed bounds are swapped, so either order works.
		If SeqCounter1 > SeqCounter2 Then
			na = SeqCounter1
			SeqCounter1 = SeqCounter2
			SeqCounter2 = na
		End If

		' Retrieve lengths of sequences
		StartLen = StartSeq.Length
		PeakX = AlleleA.Length

		' Initialize fonts, brushes, etc that we will use

		' Print to bitmap
		' Figure out the actual size and width of the bitmap

		i1 = 0
		na = SeqCounter2 - SeqCounter1
		' A single scan still gets a bitmap, two pixels wide.
		If na = 0 Then na = 1
		' Detect the maximum Peak height over the Selected region
		For PanelY = 0 To 3
			For j1 = SeqCounter1 To SeqCounter2
				If maxh < ImageArray(PanelY, j1) Then
					maxh = ImageArray(PanelY, j1)
				End If
			Next j1
		Next

		' Two pixels per scan, matching the 2-pixel step in the drawing loop.
		bmp = New Bitmap(na * 2, P1.Height, Drawing.Imaging.PixelFormat.Format24bppRgb)
		Dim r As Rectangle
		r.X = 0
		r.Y = 0
		r.Width = na * 2
		r.Height = P1.Height


		' We need to Initialize the list of colPBase
		' prior to the bitmap code. This will allow us to set all of the
		' initialization code in place before we start the graphing code.

		' Variable declarations that we need.
		Dim SeqX As Integer
		Dim SeqPointX As Integer

		' Here is the initialization code prior to the bitmap code.

		Dim q As Point

		Dim scaling As Single
		' Example: bitmap height 200 and tallest peak 1600 give 0.125, so a value of 800 is drawn
		' at y 100; maxh then becomes the baseline. A region with no signal is scaled as if 1.
		If maxh = 0 Then maxh = 1
		scaling = bmp.Height / maxh
		maxh = bmp.Height

		SeqX = SeqCounter1
		na = 0
		SeqPointX = 0
		If SeqX >= 0 Then
			For i1 = 0 To colPBase.Count - 1
				q = colPBase.Item(i1.ToString)
				If q.X >= SeqX Then
					Exit For
				End If
			Next
		End If
		SeqPointX = 0
		Dim gs As Graphics ' This is the bitmap code
		gs = Graphics.FromImage(bmp)
		gs.FillRectangle(SolidBrush4, r)

		For j1 = 0 To SeqCounter2 - SeqCounter1
			gs.DrawLine(penr, SeqPointX, maxh - CInt(ImageArray(0, SeqX) * scaling), SeqPointX + 2, maxh - CInt(ImageArray(0, SeqX + 1) * scaling))
			gs.DrawLine(penk, SeqPointX, maxh - CInt(ImageArray(1, SeqX) * scaling), SeqPointX + 2, maxh - CInt(ImageArray(1, SeqX + 1) * scaling))
			gs.DrawLine(penb, SeqPointX, maxh - CInt(ImageArray(2, SeqX) * scaling), SeqPointX + 2, maxh - CInt(ImageArray(2, SeqX + 1) * scaling))
			gs.DrawLine(peng, SeqPointX, maxh - CInt(ImageArray(3, SeqX) * scaling), SeqPointX + 2, maxh - CInt(ImageArray(3, SeqX + 1) * scaling))
			Try

				' Make a base call at each peak point.
				' Terminate list collection once we are done.
				' Note, this code uses the colPBase collection that was created earlier
				' in the code.

				If q.X = SeqX Then
					' Only the lengths of StartSeq and AlleleA are used: that many bases are
					' labelled plainly, the next AlleleA.Length bases are checked for a mixed
					' call, and the rest are labelled plainly.
					If StartLen > 0 Then
						gs.DrawString(Chr(q.Y), f1, SolidBrush1, SeqPointX, 20)
						StartLen -= 1
					ElseIf PeakX > 0 Then
						Peaks(0) = Maxium_Intensity(0, SeqX + 2, 1)
						Peaks(1) = Maxium_Intensity(1, SeqX + 2, 1)
						Peaks(2) = Maxium_Intensity(2, SeqX + 2, 1)
						Peaks(3) = Maxium_Intensity(3, SeqX + 2, 1)
						PeakHT = Peaks(0)
						t = "T"
						If Peaks(1) > PeakHT Then
							PeakHT = Peaks(1)
							t = "G"
						End If
						If Peaks(2) > PeakHT Then
							PeakHT = Peaks(2)
							t = "C"
						End If
						If Peaks(3) > PeakHT Then
							PeakHT = Peaks(3)
							t = "A"
						End If

						strType = t
						' Channels equal to the tallest height are skipped, so PeakHC is the
						' tallest other channel of this base.
						PeakHC = 0
						If PeakHT <> Peaks(0) Then
							PeakHC = Peaks(0)
							t = "T"
						End If
						If PeakHT <> Peaks(1) And Peaks(1) > PeakHC Then
							PeakHC = Peaks(1)
							t = "G"
						End If
						If PeakHT <> Peaks(2) And Peaks(2) > PeakHC Then
							PeakHC = Peaks(2)
							t = "C"
						End If
						If PeakHT <> Peaks(3) And Peaks(3) > PeakHC Then
							PeakHC = Peaks(3)
							t = "A"
						End If
						strType += t

						' A second peak above 60 percent of the first marks a mixed base with its
						' IUPAC ambiguity code. Example: 1000 and 650 give 650 > 600, so it is
						' mixed.
						If PeakHC > CInt(PeakHT * 0.6) Then
							Select Case strType
								Case "AC", "CA"
									gs.DrawString("M", f1, SolidBrush2, SeqPointX, 20)
								Case "AG", "GA"
									gs.DrawString("R", f1, SolidBrush2, SeqPointX, 20)
								Case "AT", "TA"
									gs.DrawString("W", f1, SolidBrush2, SeqPointX, 20)
								Case "CG", "GC"
									gs.DrawString("S", f1, SolidBrush2, SeqPointX, 20)
								Case "CT", "TC"
									gs.DrawString("Y", f1, SolidBrush2, SeqPointX, 20)
								Case "GT", "TG"
									gs.DrawString("K", f1, SolidBrush2, SeqPointX, 20)
							End Select
						Else
							gs.DrawString(Chr(q.Y), f1, SolidBrush2, SeqPointX, 20)
							' When the base is not mixed, strType keeps only the called letter; it
							' holds the result of the last checked base.
							strType = strType.Substring(0, 1)
						End If
						gs.DrawLine(Pens.Red, SeqPointX + 4, 50, SeqPointX + 4, P1.Height)
						PeakX -= 1
					Else
						gs.DrawString(Chr(q.Y), f1, SolidBrush1, SeqPointX, 20)
					End If
					' Move to the next peak in the collection
					i1 += 1
					If i1 < colPBase.Count Then
						q = colPBase.Item(i1.ToString)
					End If
				End If
			Catch ex As Exception

			End Try

			SeqX += 1
			SeqPointX += 2
			' The loop reads SeqX + 1 and stops 10 scans short of the array end.
			If SeqX + 1 > ImageArray.GetUpperBound(1) - 10 Or SeqX + 1 > SeqCounter2 Then Exit For
		Next j1

		' Method of saving array of letters in bitmap file
		bmp.Save(Filename)
		' Cleanup code
		bmp.Dispose()
		bmp = Nothing
		gs.Dispose()
		gs = Nothing
		SolidBrush1.Dispose() : SolidBrush2.Dispose() : SolidBrush4.Dispose() : f1.Dispose()
		penr.Dispose() : penb.Dispose() : penk.Dispose() : peng.Dispose() : PenR2.Dispose() : PenB2.Dispose() : Pen2.Dispose() : PenG2.Dispose()

	End Sub

End Class
