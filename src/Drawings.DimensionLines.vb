' Draws dimension annotations on an EDRDraw surface, which either renders to screen or emits DXF
' depending on its DXF flag. The horizontal and vertical routines place extension lines and a
' dimension line from the measured points and format the measured length as a label. They then
' choose between arrows inside the span, or arrows outside with a leader that carries the label.
' Both pass arrowheads to sb_FArrow, which can turn its triangle through sb_FRotateCoords. Every
' size and offset is a multiple of the module value fDlDmUn, and the label value is divided by
' fRt.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ATVDrawUtils

Partial Module Drawings

    Private d As Single
    Private f As Single

    'Draw a dimension line with an arrowhead at end of perpendicular lines
    Private Sub sb_FDimensionH(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef fXc1 As Single, ByRef fYc1 As Single, ByRef fXc2 As Single,
                               ByRef fYc2 As Single, ByRef fYc3 As Single, ByRef fNDm As Single, ByRef iTyp As Short, ByRef iRt As Short)
        ' fXarr holds Y coordinates despite its name. Entries 1 to 3 are the start, dimension-line
        ' level and end of the first extension line, and 4 to 6 are the same for the second; index
        ' 0 is unused.
        Dim fXarr(6), fDm, fDm1 As Single
        Dim Size As Integer
        Dim fsTmp As String

        With Drawing
            If .DXF Then
                ' DXF output takes an explicit text height. Screen output instead creates a font
                ' object, which is deleted at the end.
                .DXFTextHeight = 0.5 * fDlDmUn * 0.6#
                .DXFTextRot = 0.0#
            Else
                Size = .CharSize(CShort(fDlDmUn * 0.6#), 0)
                .ObjectSelect(Size)
            End If
            .ObjectSelect(hdcPen1)
            'Length of dimension line
            If Dataset.Fact < 100.0# Then fDm = 10.0# * Abs(fXc2 - fXc1) Else fDm = Abs(fXc2 - fXc1)
            ' Below a Fact of 100 the span is scaled up tenfold first, so 25 becomes 250.
            ' Extension lines start 0.25 units from the measured point on the fNDm side and run
            ' 0.25 units past the dimension line, which sits fNDm units beyond fYc3. For example,
            ' fYc3 = 10, fNDm = 2 and fDlDmUn = 1 give a line at 12 and extension ends at 12.25.
            fXarr(1) = fYc1 + fDlDmUn * 0.25 * Sign(fNDm)
            fXarr(2) = fYc3 + fDlDmUn * fNDm
            fXarr(3) = fYc3 + fDlDmUn * (0.25 + Abs(fNDm)) * Sign(fNDm)
            fXarr(4) = fYc2 + fDlDmUn * 0.25 * Sign(fNDm)
            fXarr(5) = fYc3 + fDlDmUn * fNDm
            fXarr(6) = fYc3 + fDlDmUn * (0.25 + Abs(fNDm)) * Sign(fNDm)
            ' For a positive fNDm the higher of the two levels is copied to the other end, and for
            ' a negative fNDm the lower, so both ends share one level.
            If Sign(fNDm) = 1 Then
                If fXarr(2) < fXarr(5) Then
                    fXarr(2) = fXarr(5)
                    fXarr(3) = fXarr(6)
                ElseIf fXarr(2) > fXarr(5) Then
                    fXarr(5) = fXarr(2)
                    fXarr(6) = fXarr(3)
                End If
            Else
                If fXarr(2) > fXarr(5) Then
                    fXarr(2) = fXarr(5)
                    fXarr(3) = fXarr(6)
                ElseIf fXarr(2) < fXarr(5) Then
                    fXarr(5) = fXarr(2)
                    fXarr(6) = fXarr(3)
                End If
            End If

            'Optional 'simplify (remove unnecessary details from) drawing' functionality
            If mSimplifyDrawing And iRt = 99 Then
                ' With simplification on and the caller's 99 marker, the label shows a per-unit
                ' figure: fDm 3000 with 2 bays per unit gives 1200. iRt is ByRef, so resetting it
                ' also changes the caller's value.
                fDm1 = fDm / 5.0# * Dataset.Drawings.NumberOfBaysPerUnit
                iRt = 0
            Else
                fDm1 = fDm
            End If

            If Dataset.OutputUnits <> 2 Then
                ' Unit modes other than 2 round to the nearest whole number. Mode 2 divides by
                ' 25.4 and keeps one decimal: fDm1 1000 with fRt 1 gives Int(394.2) / 10 = 39.4.
                ' Option Strict Off converts the number to text implicitly.
                fsTmp = Int(fDm1 / fRt + 0.5)
            Else
                fsTmp = Int(10.0# * fDm1 / (fRt * 25.4#) + 0.5) / 10.0#
            End If

            If iTyp = 1 Then fsTmp = fsTmp & " (Typ)"

            ' Label width is estimated at 0.33 units per character plus one, so a 5-character
            ' label at unit 1 needs more than 1.98. The span is signed, so with a positive fDlDmUn
            ' a span where fXc2 lies left of fXc1 takes the outside layout.
            If 0.33 * fDlDmUn * (Len(fsTmp) + 1) < fXc2 - fXc1 And iRt = 0 Then
                'Dimension line with arrowheads at both ends
                .DrawLine(fXc1, fXarr(1), fXc1, fXarr(3))
                .DrawLine(fXc1, fXarr(2), fXc2, fXarr(5))
                .DrawLine(fXc2, fXarr(4), fXc2, fXarr(6))
                ' Direction 2 points left and 0 points right, so the tips touch the extension
                ' lines and the heads lie inside the span.
                sb_FArrow(Drawing, 2, fXc1, fXarr(2), 0.0#)
                sb_FArrow(Drawing, 0, fXc2, fXarr(5), 0.0#)
                ' 0.17 units per character is half the estimated width, which centres the label on
                ' the span.
                .WriteText((fXc1 + fXc2) / 2.0# - 0.17 * fDlDmUn * Len(fsTmp), fXarr(2) + 0.7 * fDlDmUn, fsTmp)
            Else
                'Dimension line with arrowhead at one end, with extension and label
                .DrawLine(fXc1, fXarr(1), fXc1, fXarr(3))
                ' Arrows come from outside: a one-unit stub runs left of fXc1, and a leader runs
                ' right of fXc2, long enough for the label written on it.
                .DrawLine(fXc1 - fDlDmUn, fXarr(2), fXc1, fXarr(2))
                .DrawLine(fXc2, fXarr(5), fXc2 + fDlDmUn * (0.5 + 0.3 * Len(fsTmp)), fXarr(5))
                .DrawLine(fXc2, fXarr(4), fXc2, fXarr(6))
                sb_FArrow(Drawing, 0, fXc1, fXarr(2), 0.0#)
                sb_FArrow(Drawing, 2, fXc2, fXarr(5), 0.0#)
                .WriteText(fXc2 + fDlDmUn / 2.0#, fXarr(2) + 0.7 * fDlDmUn, fsTmp)
            End If

            If Not .DXF Then .ObjectDelete(Size)
        End With
    End Sub

    'Draw a vertical dimension line with arrowhead at end of perpendicular lines
    Private Sub sb_FDimensionV(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef fXc1 As Single,
                               ByRef fYc1 As Single, ByRef fXc2 As Single, ByRef fYc2 As Single, ByRef fXc3 As Single, ByRef fNDm As Single, ByRef iBl As Short)
        ' fXarr holds X coordinates here, laid out as in the horizontal routine.
        Dim fDm As Single, fXarr(6), fYpl1, fXpl1 As Single, Size As Integer
        Dim fsTmp As String

        With Drawing
            If .DXF Then
                .DXFTextHeight = 0.5 * fDlDmUn * 0.6#
                .DXFTextRot = 90.0#
            Else
                ' The font object is created at 90 degrees and TextRotation is also set; it is
                ' reset to 0 on exit so that later text is horizontal.
                Size = .CharSize(CShort(fDlDmUn * 0.6#), 90)
                .TextRotation = 90.0#
                .ObjectSelect(Size)
            End If
            .ObjectSelect(hdcPen1)
            'Length of dimension line
            If Dataset.Fact < 100.0# Then fDm = 10.0# * Abs(fYc2 - fYc1) Else fDm = Abs(fYc2 - fYc1)
            fXarr(1) = fXc1 + fDlDmUn * 0.25 * Sign(fNDm)
            fXarr(2) = fXc3 + fDlDmUn * fNDm
            fXarr(3) = fXc3 + fDlDmUn * (0.25 + Abs(fNDm)) * Sign(fNDm)
            fXarr(4) = fXc2 + fDlDmUn * 0.25 * Sign(fNDm)
            fXarr(5) = fXc3 + fDlDmUn * fNDm
            fXarr(6) = fXc3 + fDlDmUn * (0.25 + Abs(fNDm)) * Sign(fNDm)

            If Dataset.OutputUnits <> 2 Then
                fsTmp = Int(fDm / fRt + 0.5)
            Else
                fsTmp = Int(10.0# * fDm / (fRt * 25.4#) + 0.5) / 10.0#
            End If

            ' iBl = 0 forces the inside layout whatever the fit. Unlike the horizontal routine,
            ' the span is absolute and there is no simplification step.
            If iBl = 0 Or 0.33 * fDlDmUn * (Len(fsTmp) + 1) < Abs(fYc2 - fYc1) Then
                'Dimension line with arrowheads at both ends
                .DrawLine(fXarr(1), fYc1, fXarr(3), fYc1)
                .DrawLine(fXarr(2), fYc1, fXarr(5), fYc2)
                .DrawLine(fXarr(4), fYc2, fXarr(6), fYc2)
                ' Direction 3 points toward lower Y at fYc1 and direction 1 toward higher Y at
                ' fYc2, so the arrows point outward when fYc2 is above fYc1.
                sb_FArrow(Drawing, 3, fXarr(2), fYc1, 0.0#)
                sb_FArrow(Drawing, 1, fXarr(5), fYc2, 0.0#)
                'Label
                fYpl1 = fXarr(2) - 7.0# / 10.0# * fDlDmUn
                fXpl1 = (fYc1 + fYc2) / 2.0# - 0.17 * fDlDmUn * Len(fsTmp)
                .WriteTextAlign(TA_LEFT, TA_TOP, fYpl1, fXpl1, fYpl1, fXpl1, fsTmp)
            Else
                'Dimension line with arrowhead at one end, with extension and label
                .DrawLine(fXarr(1), fYc1, fXarr(3), fYc1)
                ' The leader before fYc1 is sized to the label like the horizontal leader, and the
                ' label starts at its far end.
                .DrawLine(fXarr(2), fYc1 - fDlDmUn * (0.5 + 0.3 * Len(fsTmp)), fXarr(2), fYc1)
                .DrawLine(fXarr(5), fYc2, fXarr(5), fYc2 + fDlDmUn)
                .DrawLine(fXarr(4), fYc2, fXarr(6), fYc2)
                sb_FArrow(Drawing, 1, fXarr(2), fYc1, 0.0#)
                sb_FArrow(Drawing, 3, fXarr(5), fYc2, 0.0#)
                'Label
                fYpl1 = fXarr(2) - 7.0# / 10.0# * fDlDmUn
                fXpl1 = fYc1 - fDlDmUn * (0.5 + 0.3 * Len(fsTmp))
                .WriteTextAlign(TA_LEFT, TA_TOP, fYpl1, fXpl1, fYpl1, fXpl1, fsTmp)
            End If

            If Not .DXF Then .ObjectDelete(Size)
            .TextRotation = 0.0#
        End With
    End Sub

    'Draw a filled arrowhead
    Private Sub sb_FArrow(ByRef Drawing As EDRDraw, ByRef iDir As Short,
                          ByRef fX As Single, ByRef fY As Single, ByRef fAn As Single)
        ' Index 0 is the tip at (fX, fY). Indices 1 and 2 form a base fDlDmUn/6 wide, set
        ' fDlDmUn/3 back from the tip. Directions 0 to 3 point toward +X, +Y, -X and -Y.
        Dim fX1(2), fY1(2), fPi As Single, fNewBrush As Integer, ic As Integer

        'Arrow at a given location with possible rotation by fAn

        fPi = 3.142857

        With Drawing
            Select Case iDir
                Case 0
                    fX1(0) = fX : fY1(0) = fY
                    fX1(1) = fX - fDlDmUn / 3.0# : fY1(1) = fY - fDlDmUn / 12.0#
                    fX1(2) = fX - fDlDmUn / 3.0# : fY1(2) = fY + fDlDmUn / 12.0#
                Case 1
                    fX1(0) = fX : fY1(0) = fY
                    fX1(1) = fX - fDlDmUn / 12.0# : fY1(1) = fY - fDlDmUn / 3.0#
                    fX1(2) = fX + fDlDmUn / 12.0# : fY1(2) = fY - fDlDmUn / 3.0#
                Case 2
                    fX1(0) = fX : fY1(0) = fY
                    fX1(1) = fX + fDlDmUn / 3.0# : fY1(1) = fY - fDlDmUn / 12.0#
                    fX1(2) = fX + fDlDmUn / 3.0# : fY1(2) = fY + fDlDmUn / 12.0#
                Case 3
                    fX1(0) = fX : fY1(0) = fY
                    fX1(1) = fX - fDlDmUn / 12.0# : fY1(1) = fY + fDlDmUn / 3.0#
                    fX1(2) = fX + fDlDmUn / 12.0# : fY1(2) = fY + fDlDmUn / 3.0#
            End Select

            ' fAn is in radians, and rotation is skipped below about half a degree; every call in
            ' this module passes 0. Base vertices are made relative to the tip, rotated, and
            ' shifted back, so the arrow turns about its tip.
            If Abs(fAn * 180.0# / fPi) > 0.5 Then
                For ic = 1 To 2
                    fX1(ic) = fX1(ic) - fX1(0)
                    fY1(ic) = fY1(ic) - fY1(0)
                    sb_FRotateCoords(fX1(ic), fY1(ic), fAn)
                    fX1(ic) = fX1(ic) + fX1(0)
                    fY1(ic) = fY1(ic) + fY1(0)
                Next
            End If

            ' A new black brush fills the triangle and is deleted right after drawing.
            fNewBrush = .BrushCreate(RGB(0, 0, 0))
            .ObjectSelect(fNewBrush)
            .DrawPolygon(3, fX1, fY1)
            .ObjectDelete(fNewBrush)

        End With

    End Sub

    'Rotate coordinate system coord values by the passed angle
    Private Sub sb_FRotateCoords(ByRef fX As Object, ByRef fY As Object, ByRef fAn As Object)
        ' The parameters are late-bound Objects, so the arithmetic below relies on runtime
        ' conversion.
        Dim fFi, fLIJ As Single
        Dim fPi As Single

        fPi = 3.142857

        ' A zero vector or a zero angle leaves the values unchanged.
        If fX = 0 And fY = 0 Then Exit Sub

        If fAn = 0 Then Exit Sub

        ' The point is converted to polar form, with fLIJ as its length and fFi as its angle. Axis
        ' cases are handled separately to avoid dividing by zero, and Atan is shifted by fPi for
        ' negative X. For example, (0, 1) rotated by fPi/2 gets angle fPi and becomes about (-1,
        ' 0).
        fLIJ = Sqrt(fX ^ 2 + fY ^ 2)
        If fY = 0 And fX > 0 Then
            fFi = 0.0#
        ElseIf fY = 0 And fX < 0 Then
            fFi = fPi
        ElseIf fY > 0 And fX = 0 Then
            fFi = fPi / 2.0#
        ElseIf fY < 0 And fX = 0 Then
            fFi = 3.0# * fPi / 2.0#
        Else
            If fX < 0 Then
                fFi = Atan(fY / fX) + fPi
            Else
                fFi = Atan(fY / fX)
            End If
        End If
        fFi = fFi + fAn
        fX = fLIJ * Cos(fFi)
        fY = fLIJ * Sin(fFi)

    End Sub

End Module
