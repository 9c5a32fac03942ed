' Draws the title block and the simplified-drawing caption inside a border rectangle on an EDRDraw
' surface, with y growing upward from YBottom. sb_TitleBlock reads header strings, outlines the
' inset border, then builds a table in the lower-right quarter-height, half-width area. Its left
' half holds revision columns, a scale label and notes; its right half holds the code year,
' drawing number, logo, up to three title lines and five headings. Each text run follows the same
' order: create a size object, select it, write, then ObjectDelete it. sb_SimplifyText writes one
' templated line near the lower-left corner, but only when mSimplifyDrawing is set.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ATVDrawUtils
Imports AspenTech.EDR.Drawing
Imports AspenTech.EDR.Infrastructure

Partial Module Drawings

	''' <summary>
	''' Lays out the whole title block from the four border edges; all table positions derive from
	''' the half-width i and the third-height o, so resizing the border rescales every cell.
	''' </summary>
	Private Sub sb_TitleBlock(ByRef ACDrawing As ACDrawings, ByRef Drawing As EDRDraw, ByRef xLeft As Single, ByRef xRight As Single, ByRef yTop As Single, ByRef YBottom As Single) 'sb_Title Bloack
		' ------------------------------------------------------------------------------------------------------------
		' Purpose: Draws a box x number of inches off the bottom of the border and secs it up into 3x8 segments.
		'          A table of rows of data is next drawn within this seg. The table cells are the default cell
		'          data entered in the FICE tables. The drawing number is constructed of the first header field
		'          with '1' (filler )appended to it.
		' Replaces Delta function 8015
		' ------------------------------------------------------------------------------------------------------------
		Dim i As Single
		Dim d, f As Single
		Dim o As Single
		Dim Rows As Single
		Dim dUnit As Single
		Dim iRow As Short
		Dim Text(5) As String
		Dim Holder As Integer
		Dim Catelog As String
		Dim addVal As Short
		Const Margin As Single = 5 'Margin offset in inches from the border lines
		Dim RowNo As Short
		Const RowCount As Short = 14
		Dim fontSize As Short

		fontSize = 12
		Dim s1, s2, s3, s4, partNum, rev1, rev2, revDash, scale As String
		' The header strings start empty so the String.IsNullOrEmpty tests below work even if
		' GetDrawingHeaderInformation leaves a field unassigned.
		s1 = String.Empty
		s2 = String.Empty
		s3 = String.Empty
		s4 = String.Empty
		partNum = String.Empty
		rev1 = String.Empty
		rev2 = String.Empty
		revDash = String.Empty
		scale = String.Empty
		Call DrawingBox.GetDrawingHeaderInformation(s1, s2, s3, s4, partNum, rev1, rev2, revDash, scale)

		Dim dFactor As Double
		' An empty or non-numeric scale string gives dFactor 1; dFactor scales only the three
		' title-line fonts further down.
		If Not Double.TryParse(scale, dFactor) Then
			dFactor = 1
		End If

		' Example: a border 800 wide and 600 tall gives i = 400, so the table is 400 wide, and o =
		' 200, so RowHeight below is 200 / 14 ≈ 14.3.
		i = Abs(xRight - xLeft) / 2 'Width to half the table , from left margin to centerline
		o = Abs(YBottom - yTop) / 3 'Makes them 1/3rds !!!
		f = xRight - xLeft - 2 * Margin ' Constrained box line width
		d = YBottom - yTop - 2 * Margin ' Constrained box line height

		Holder = Drawing.CharSize(fontSize, 0)
		Drawing.ObjectSelect(Holder)
		Drawing.DrawBox(xLeft + Margin, YBottom + Margin, xRight - Margin, yTop - Margin)


		'first draw the main lines of the table
		Dim tableLeftXcoord As Single
		Dim tableRightXcoord As Single
		Dim tableTopYCoord As Single
		Dim tableBottomYCoord As Single
		' The table hugs the right and bottom inset edges, sits Margin above YBottom and rises o
		' from there.
		tableLeftXcoord = xRight - Margin - i
		tableRightXcoord = xRight - Margin
		tableTopYCoord = YBottom + Margin + o
		tableBottomYCoord = YBottom + Margin

		Drawing.DrawBox(tableLeftXcoord, tableTopYCoord, tableRightXcoord, tableBottomYCoord)
		' The vertical line at i / 2 splits the table into the left half (revisions, scale, notes)
		' and the right half (title area).
		Drawing.DrawLine(tableLeftXcoord + i / 2, tableTopYCoord, tableLeftXcoord + i / 2, tableBottomYCoord)

		Dim RowTextList As List(Of String) = ACDrawing.TitleHeadings
		' create the rows
		Dim RowHeight As Single = o / RowCount
		' Only iRow 9 to 13 draw, and only across the left half, so the lines sit 5, 4, 3, 2 and 1
		' rows above the bottom; rows above them stay open for notes.
		For iRow = 1 To RowCount
			If iRow <> RowCount Then
				If iRow < 9 Then 'For heading lines just draw lines accross
				Else
					Drawing.DrawLine(tableLeftXcoord, tableTopYCoord - RowHeight * iRow, tableLeftXcoord + i / 2, tableTopYCoord - RowHeight * iRow)
				End If
			End If
		Next iRow

		'Bottom table part//
		'Draw the lines of the first table
		Dim jj, j As Short
		Dim TempLeft, nf As Single
		Dim varColwidth As Single
		' Seven equal columns span the left half; with 400-wide halves split at 200, each is about
		' 28.6 wide.
		varColwidth = (i / 2) / 7
		TempLeft = tableLeftXcoord
		nf = 0
		For j = 1 To 7
			TempLeft = TempLeft + varColwidth
			' Skipping the line after column 3 merges columns 3 and 4 into one Description cell; j
			' = 7 would land on the centre divider, already drawn.
			If j = 3 Or j = 7 Then
			Else
				Drawing.DrawLine(TempLeft, tableBottomYCoord, TempLeft, RowHeight * 4 + tableBottomYCoord)
			End If
			nf = TempLeft - varColwidth
			If j = 1 Then
				Drawing.WriteTextAlign(TA_CENTER, TA_TOP, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord - 3, "Rev: ")
			End If
			If j = 2 Then
				Drawing.WriteTextAlign(TA_CENTER, TA_TOP, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord - 3, "Date: ")
			End If
			If j = 3 Then
				' Centred on nf + varColwidth, the boundary between columns 3 and 4, which is the
				' middle of the merged Description cell.
				Drawing.WriteTextAlign(TA_CENTER, TA_TOP, nf + varColwidth, RowHeight * 4 + tableBottomYCoord, nf + varColwidth, RowHeight * 4 + tableBottomYCoord - 3, "Description")
			End If
			If j = 5 Then
				Drawing.WriteTextAlign(TA_CENTER, TA_TOP, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord - 3, "Dwg.")
			End If
			If j = 6 Then
				Drawing.WriteTextAlign(TA_CENTER, TA_TOP, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord - 3, "Chk.")
			End If
			If j = 7 Then
				Drawing.WriteTextAlign(TA_CENTER, TA_TOP, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord, nf + varColwidth / 2, RowHeight * 4 + tableBottomYCoord - 3, "Appd.")
			End If
		Next j

		' Scale sits on the row 5 line and Notes at the table top (row 14), leaving rows 13 down
		' to 6 for note text.
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, tableLeftXcoord + 5, RowHeight * 5 + tableBottomYCoord, tableLeftXcoord + 5, RowHeight * 5 + tableBottomYCoord - 3, "Scale:")
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, tableLeftXcoord + 5, RowHeight * 14 + tableBottomYCoord, tableLeftXcoord + 5, RowHeight * 14 + tableBottomYCoord - 3, "Notes:")

		jj = 1
		' At most eight notes are written, the first at row 13 and the eighth at row 6; an empty
		' Notes list skips the loop.
		For jj = 1 To Min((8), ACDrawing.Notes.Count)
			Drawing.WriteTextAlign(TA_LEFT, TA_TOP, tableLeftXcoord + 5, RowHeight * (14 - jj) + tableBottomYCoord, tableLeftXcoord + 5, RowHeight * (14 - jj) + tableBottomYCoord - 3, ACDrawing.Notes(jj - 1))
		Next

		Drawing.ObjectDelete(Holder)

		Holder = CreateAndSelectFontSize(Drawing, fontSize, 0)
		Drawing.ObjectSelect(Holder)
		'***********************
		'second part of the table
		varColwidth = (i / 2) / 8
		Dim rightHalfLeftXcoord As Single
		rightHalfLeftXcoord = tableLeftXcoord + i / 2
		For j = 1 To 4
			Drawing.DrawLine(rightHalfLeftXcoord, RowHeight * j + tableBottomYCoord, rightHalfLeftXcoord + varColwidth * 3, RowHeight * j + tableBottomYCoord)
		Next j

		Drawing.DrawLine(rightHalfLeftXcoord + varColwidth * 3, tableBottomYCoord, rightHalfLeftXcoord + varColwidth * 3, RowHeight * 4 + tableBottomYCoord)
		' The code-year text always takes the current system year.
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + 5, RowHeight * 4 + tableBottomYCoord, rightHalfLeftXcoord + 5, RowHeight * 4 + tableBottomYCoord - 3, "ASME VIII-1 " & Date.Today.Year.ToString())

		Drawing.DrawLine(rightHalfLeftXcoord + varColwidth * 3, RowHeight * 2 + tableBottomYCoord, tableRightXcoord, RowHeight * 2 + tableBottomYCoord)
		Drawing.DrawLine(rightHalfLeftXcoord + varColwidth * 3, RowHeight * 4 + tableBottomYCoord, tableRightXcoord, RowHeight * 4 + tableBottomYCoord)
		' A divider at 7.35 units separates the Dwg No. cell from the Rev cell in the bottom two
		' rows only.
		Drawing.DrawLine(rightHalfLeftXcoord + varColwidth * 7.35, tableBottomYCoord, rightHalfLeftXcoord + varColwidth * 7.35, RowHeight * 2 + tableBottomYCoord)

		Drawing.ObjectDelete(Holder)


		' The 1.5× size converts to Short for the ByRef parameter under Option Strict Off, 12 ×
		' 1.5 = 18; the label is vertically centred on row 3, between the row 2 and row 4 lines.
		Holder = CreateAndSelectFontSize(Drawing, fontSize * 1.5, 0)
		Drawing.ObjectSelect(Holder)
		Drawing.WriteTextAlign(TA_LEFT, TA_CENTER, rightHalfLeftXcoord + varColwidth * 3 + 15, RowHeight * 3 + tableBottomYCoord, rightHalfLeftXcoord + varColwidth * 3 + 15, RowHeight * 3 + tableBottomYCoord, "Setting Plan")
		Drawing.ObjectDelete(Holder)


		Holder = CreateAndSelectFontSize(Drawing, fontSize, 0)
		Drawing.ObjectSelect(Holder)
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + varColwidth * 3 + 5, RowHeight * 2 + tableBottomYCoord, rightHalfLeftXcoord + varColwidth * 3 + 5, RowHeight * 2 + tableBottomYCoord - 3, "Dwg No.:")
		' The drawing number is at most the first 20 characters of the first header field followed
		' by " 1".
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + varColwidth * 3 + 15, RowHeight * 1 + tableBottomYCoord, rightHalfLeftXcoord + varColwidth * 3 + 15, RowHeight * 1 + tableBottomYCoord - 3, Left(s1, 20) & " 1")
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + varColwidth * 7.35 + 2, RowHeight * 2 + tableBottomYCoord, rightHalfLeftXcoord + varColwidth * 7.35 + 2, RowHeight * 2 + tableBottomYCoord - 3, "Rev:")
		Drawing.ObjectDelete(Holder)

		Dim LogoBlock As Single = rightHalfLeftXcoord + (RowHeight * 0.15) 'converted from delta twips to inches

		Dim rightLogoColumn As Single = LogoBlock + RowHeight * 3.75
		Dim leftLogoColumn As Single = RowHeight * 9 - RowHeight * 0.625
		Dim rightLogoRow As Single = RowHeight * 4 + RowHeight * 0.625

		' A zero return from DrawLogo is taken as no logo drawn; then the title text is centred on
		' the right half (rightHalfLeftXcoord + i / 4). Otherwise it is centred between the logo's
		' right edge and the table edge.
		Dim logoCharSize As Integer = Drawing.DrawLogo(LogoBlock, leftLogoColumn, rightLogoColumn, rightLogoRow)
		Dim textCenter As Single = rightLogoColumn + (tableRightXcoord - rightLogoColumn) / 2
		If logoCharSize = 0 Then
			textCenter = rightHalfLeftXcoord + i / 4
		End If

		' 6.5 rows above the bottom is the middle of the band between the row 4 line and the row 9
		' line drawn later; as Object it is added to Single values late-bound.
		Dim yNotes As Object = RowHeight * 4 + RowHeight * 5 / 2 + tableBottomYCoord
		' No title text is written when the second header field is empty, whatever the third and
		' fourth hold.
		If Not String.IsNullOrEmpty(s2) Then
			If String.IsNullOrEmpty(s3) And String.IsNullOrEmpty(s4) Then
				' A lone title line gets the largest size: 12 × 3 × dFactor, so 36 when the scale
				' string is missing.
				Holder = CreateAndSelectFontSize(Drawing, fontSize * 3 * dFactor, 0)
				Drawing.ObjectSelect(Holder)
				Drawing.WriteTextAlign(TA_CENTER, TA_CENTER, textCenter, yNotes, textCenter, yNotes, s2)
				Drawing.ObjectDelete(Holder)
			ElseIf String.IsNullOrEmpty(s3) Or String.IsNullOrEmpty(s4) Then
				' With exactly one of s3 and s4 present, s4 is moved into s3 so the second line
				' always prints whichever one exists.
				If String.IsNullOrEmpty(s3) Then s3 = s4
				Holder = CreateAndSelectFontSize(Drawing, fontSize * 2.5 * dFactor, 0)
				Drawing.ObjectSelect(Holder)
				Drawing.WriteTextAlign(TA_CENTER, TA_CENTER, textCenter, yNotes + RowHeight * 0.75, textCenter, yNotes + RowHeight * 0.75, s2)
				Drawing.ObjectDelete(Holder)
				Holder = CreateAndSelectFontSize(Drawing, fontSize * 1.75 * dFactor, 0)
				Drawing.ObjectSelect(Holder)
				Drawing.WriteTextAlign(TA_CENTER, TA_CENTER, textCenter, yNotes - RowHeight * 0.5, textCenter, yNotes - RowHeight * 0.5, s3)
				Drawing.ObjectDelete(Holder)
			Else
				' With all three lines present, sizes step down 2.25, 1.75, 1.25 times the base
				' and are bottom-aligned at +0.25, −0.75 and −1.5 rows from the band centre.
				Holder = CreateAndSelectFontSize(Drawing, fontSize * 2.25 * dFactor, 0)
				Drawing.ObjectSelect(Holder)
				Drawing.WriteTextAlign(TA_CENTER, TA_BOTTOM, textCenter, yNotes + RowHeight * 0.25, textCenter, yNotes + RowHeight * 0.25, s2)
				Drawing.ObjectDelete(Holder)
				Holder = CreateAndSelectFontSize(Drawing, fontSize * 1.75 * dFactor, 0)
				Drawing.ObjectSelect(Holder)
				Drawing.WriteTextAlign(TA_CENTER, TA_BOTTOM, textCenter, yNotes - RowHeight * 0.75, textCenter, yNotes - RowHeight * 0.75, s3)
				Drawing.ObjectDelete(Holder)
				Holder = CreateAndSelectFontSize(Drawing, fontSize * 1.25 * dFactor, 0)
				Drawing.ObjectSelect(Holder)
				Drawing.WriteTextAlign(TA_CENTER, TA_BOTTOM, textCenter, yNotes - RowHeight * 1.5, textCenter, yNotes - RowHeight * 1.5, s4)
				Drawing.ObjectDelete(Holder)
			End If
		End If

		Holder = CreateAndSelectFontSize(Drawing, fontSize, 0)
		Drawing.ObjectSelect(Holder)
		' The row 9 line closes the title band; the five rows above it take the headings.
		Drawing.DrawLine(rightHalfLeftXcoord, RowHeight * 9 + tableBottomYCoord, tableRightXcoord, RowHeight * 9 + tableBottomYCoord)

		' TitleHeadings needs at least five entries; entry 0 lands in the top row and entry 4 in
		' row 10, each cut to 70 characters.
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + 15, RowHeight * 10 + tableBottomYCoord, rightHalfLeftXcoord + 15, RowHeight * 10 + tableBottomYCoord - 3, Left(RowTextList(4), 70))
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + 15, RowHeight * 11 + tableBottomYCoord, rightHalfLeftXcoord + 15, RowHeight * 11 + tableBottomYCoord - 3, Left(RowTextList(3), 70))
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + 15, RowHeight * 12 + tableBottomYCoord, rightHalfLeftXcoord + 15, RowHeight * 12 + tableBottomYCoord - 3, Left(RowTextList(2), 70))
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + 15, RowHeight * 13 + tableBottomYCoord, rightHalfLeftXcoord + 15, RowHeight * 13 + tableBottomYCoord - 3, Left(RowTextList(1), 70))
		Drawing.WriteTextAlign(TA_LEFT, TA_TOP, rightHalfLeftXcoord + 15, RowHeight * 14 + tableBottomYCoord, rightHalfLeftXcoord + 15, RowHeight * 14 + tableBottomYCoord - 3, Left(RowTextList(0), 70))

		Drawing.ObjectDelete(Holder)
	End Sub

	''' <summary>
	''' Coordinates are passed ByVal here, so the border values the caller holds cannot change.
	''' </summary>
	Private Sub sb_SimplifyText(ByRef ACDrawing As ACDrawings, ByRef Drawing As EDRDraw, ByVal Dataset As Dataset, ByVal xLeft As Single, ByVal xRight As Single, ByVal yTop As Single, ByVal YBottom As Single) 'sb_Simplify_Text
		' ------------------------------------------------------------------------------------------------------------
		' Purpose: Draws the simplified drawing text with the number of bays per unit in the title block
		'          off the bottom of the border
		' Replaces Delta function 8025 (RevText2)
		' ------------------------------------------------------------------------------------------------------------
		'Limitations: text to be placed comes from the drawing settings
		' ------------------------------------------------------------------------------------------------------------

		Const FontHeight As Short = 16 'In delta 26
		Const Margin As Single = 5 'Margin offset in inches from the border lines
		Dim i As Single
		Dim f As Single
		Dim o As Single
		Dim M1X As Single
		Dim M2X As Single
		Dim M1Y As Single
		Dim M2Y As Single
		Dim varTextHeight As Single
		Dim Holder As Integer
		Dim MLine As String

		' Nothing is drawn unless simplified-drawing mode is set.
		If (mSimplifyDrawing = False) Then
			Exit Sub
		End If

		i = Abs(xRight - xLeft) / 2
		o = Abs(YBottom - yTop) / 3
		M1X = xLeft + Margin + 10
		M2X = xLeft + i / 2
		M1Y = YBottom + Margin + 10
		' M2X and M2Y are passed as the second anchor point of the text; M2Y is half of o without
		' the YBottom offset.
		M2Y = o / 2
		Const flags As Short = 0

		With Drawing

			Holder = .CharSize(FontHeight, 0)
			.ObjectSelect(Holder)
			MLine = ACDrawing.SimplifyDrawingText
			' Every "%1" in the template becomes the bays-per-unit count; a template with no "%1"
			' is written unchanged.
			MLine = Replace(MLine, "%1", CStr(Dataset.Drawings.NumberOfBaysPerUnit))
			.WriteTextAlign(TA_LEFT, TA_BOTTOM, M1X, M1Y, M2X, M2Y, MLine) 'this is a fixed number set in the FICE source
			.ObjectDelete(Holder)
		End With
	End Sub

	''' <summary>
	''' Sets the drawing's text height and rotation first, so they apply in both branches.
	''' </summary>
	Private Function CreateAndSelectFontSize(ByRef Drawing As EDRDraw, ByRef fontSize As Short, ByRef Orientation As Short, Optional ByRef FontText As Object = Nothing) As Integer
		Drawing.TextHeight = fontSize
		Drawing.TextRotation = Orientation
		' When FontText is given it is selected and the function returns 0 because nothing is
		' assigned; otherwise a new size object is created, selected and its handle returned, and
		' the caller must ObjectDelete it.
		If Not (IsNothing(FontText)) Then
			Drawing.ObjectSelect(FontText)
		Else
			CreateAndSelectFontSize = Drawing.CharSize(fontSize, Orientation)
			Drawing.ObjectSelect(CreateAndSelectFontSize)
		End If
	End Function

	Private Function ScaleFont(ByRef dimScale As Single) As Short
		' The result depends only on fDlDmUn: Int floors the quotient, so fDlDmUn = 0 gives 59.975
		' / 3.7567 ≈ 15.96, returned as 15.
		Return CShort(Int((fDlDmUn + 59.975) / 3.7567))
	End Function
End Module
