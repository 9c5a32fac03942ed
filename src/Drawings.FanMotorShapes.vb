' Draws a fan-and-motor assembly onto an EDRDraw surface from two precomputed coordinate tables,
' and picks one of three renderings from the angle fAn in radians. The tables are indexed (row,
' point): rows 1 and 2 are the two side outlines, row 0 is a centre, and points 1 to 14 run from
' the legs up to the top of the motor. Near 0° or 180° each part is drawn edge-on as
' quadrilaterals, lines and circular bolt arcs. At other angles round parts become ellipses
' foreshortened by Sin or Cos of the angle, drawn from the top down below π and from the legs up
' otherwise. One brush is created per call and deleted at the end, and the module-level fXc/fYc
' arrays serve as a four-point scratch buffer for every polygon.
Imports BelneLia.EDR.Drawing.General.GeneralFunctions

Partial Module Drawings

    ' 3 Unit Global Pen & brush 

    Private Sub sb_FFanMDraw(ByRef Drawing As ATVDrawUtils.EDRDraw,
                         ByRef Dataset As Dataset,
                         ByRef fXcFm(,) As Single,
                         ByRef fYcFm(,) As Single,
                         ByRef fAn As Single)


        ' PI is 22/7 ≈ 3.142857, a little above Math.PI, and every degree threshold below is
        ' converted with this value: 1.5° becomes about 0.02619 rad and 178.5° about 3.11667 rad.
        ' Sin(PI) here is about -0.00126, not zero.
        Dim PI As Single = 22 / 7 '180 degrees changed to radians
        Dim l_hBrush As Integer
        Dim objPen As Integer

        With Drawing
            ' The brush uses the module-level colour lClFm. Its handle is released by ObjectDelete
            ' at the end of the With block, so any early exit added in between must delete it as
            ' well.
            l_hBrush = .BrushCreate(lClFm)
            ' The grey pen is used only when drawing is simplified and the current unit is inches
            ' or millimetres; otherwise hdcPen1. Both are module-level pen handles that are
            ' selected repeatedly below and are not created or deleted here.
            If (mSimplifyDrawing And (mCurrentUnit = Units.Inch Or mCurrentUnit = Units.Millimeter)) Then
                objPen = hdcPenGrey
            Else
                objPen = hdcPen1
            End If

            ' The brush is selected once, before any shape is drawn; after this the branches
            ' select only the pen.
            .ObjectSelect(l_hBrush) 'For Deleting Bolts 
            ' This is the edge-on case: fAn above 358.5°, below 1.5° (negatives included), or
            ' strictly between 178.5° and 181.5°. For example, fAn = 3.13 lies between 3.11667 and
            ' 3.16905 and lands here, while fAn = 1.0 does not. The boundary values themselves
            ' fall through to the later tests.
            If fAn > 358.5 * PI / 180 Or fAn < 1.5 * PI / 180 Or (fAn > 178.5 * PI / 180 And fAn < 181.5 * PI / 180) Then
                'Legs
                fXc(0) = fXcFm(2, 1) : fYc(0) = fYcFm(2, 1)
                ' Each quadrilateral goes row 2 at the lower point index, row 1 at the same index,
                ' row 1 at the upper index, then row 2 at the upper index, so the four corners
                ' form a closed outline in order. Only entries 0 to 3 of fXc/fYc are written, and
                ' DrawPolygon is told to use 4 points.
                fXc(1) = fXcFm(1, 1) : fYc(1) = fYcFm(1, 1)
                fXc(2) = fXcFm(1, 2) : fYc(2) = fYcFm(1, 2)
                fXc(3) = fXcFm(2, 2) : fYc(3) = fYcFm(2, 2)
                .DrawPolygon(4, fXc, fYc)
                'Foundation bolts
                .DrawArc(0, Dataset.CornerRadiusRatio0 * Dataset.FanMotorLength, 0, 360, fXcFm(1, 4), fYcFm(1, 4), False)
                ' Bolts are full 0–360 arcs whose radius is a ratio times the fan motor length
                ' rather than a distance from the tables. The motor bolts at point 12 use the same
                ' form with CornerRadiusRatio1.
                .DrawArc(0, Dataset.CornerRadiusRatio0 * Dataset.FanMotorLength, 0, 360, fXcFm(2, 4), fYcFm(2, 4), False)
                'Supports
                .ObjectSelect(objPen)
                fXc(0) = fXcFm(2, 3) : fYc(0) = fYcFm(2, 3)
                fXc(1) = fXcFm(1, 3) : fYc(1) = fYcFm(1, 3)
                fXc(2) = fXcFm(1, 6) : fYc(2) = fYcFm(1, 6)
                fXc(3) = fXcFm(2, 6) : fYc(3) = fYcFm(2, 6)
                .DrawPolygon(4, fXc, fYc)
                fXc(0) = fXcFm(2, 5) : fYc(0) = fYcFm(2, 5)
                fXc(1) = fXcFm(1, 5) : fYc(1) = fYcFm(1, 5)
                fXc(2) = fXcFm(1, 7) : fYc(2) = fYcFm(1, 7)
                fXc(3) = fXcFm(2, 7) : fYc(3) = fYcFm(2, 7)
                .DrawPolygon(4, fXc, fYc)
                'Deck
                .ObjectSelect(objPen)
                ' The deck is drawn as open lines: the cross line at point 3 and, in each row, the
                ' side edge from point 5 to point 7.
                .DrawLine(fXcFm(2, 3), fYcFm(2, 3), fXcFm(1, 3), fYcFm(1, 3))
                .DrawLine(fXcFm(1, 5), fYcFm(1, 5), fXcFm(1, 7), fYcFm(1, 7))
                .DrawLine(fXcFm(2, 5), fYcFm(2, 5), fXcFm(2, 7), fYcFm(2, 7))
                'Motor bolts
                .DrawArc(0, Dataset.CornerRadiusRatio1 * Dataset.FanMotorLength, 0, 360, fXcFm(1, 12), fYcFm(1, 12), False)
                .DrawArc(0, Dataset.CornerRadiusRatio1 * Dataset.FanMotorLength, 0, 360, fXcFm(2, 12), fYcFm(2, 12), False)
                'Upper Support
                .ObjectSelect(objPen)
                fXc(0) = fXcFm(2, 9) : fYc(0) = fYcFm(2, 9)
                fXc(1) = fXcFm(1, 9) : fYc(1) = fYcFm(1, 9)
                fXc(2) = fXcFm(1, 14) : fYc(2) = fYcFm(1, 14)
                fXc(3) = fXcFm(2, 14) : fYc(3) = fYcFm(2, 14)
                .DrawPolygon(4, fXc, fYc)
                'Upper Support
                fXc(0) = fXcFm(2, 11) : fYc(0) = fYcFm(2, 11)
                fXc(1) = fXcFm(1, 11) : fYc(1) = fYcFm(1, 11)
                fXc(2) = fXcFm(1, 13) : fYc(2) = fYcFm(1, 13)
                fXc(3) = fXcFm(2, 13) : fYc(3) = fYcFm(2, 13)
                .DrawPolygon(4, fXc, fYc)
                'Upper Deck
                .ObjectSelect(objPen)
                .DrawLine(fXcFm(2, 14), fYcFm(2, 14), fXcFm(1, 14), fYcFm(1, 14))
                .DrawLine(fXcFm(1, 11), fYcFm(1, 11), fXcFm(1, 13), fYcFm(1, 13))
                .DrawLine(fXcFm(2, 11), fYcFm(2, 11), fXcFm(2, 13), fYcFm(2, 13))
                'Motor
                fXc(0) = fXcFm(2, 8) : fYc(0) = fYcFm(2, 8)
                fXc(1) = fXcFm(1, 8) : fYc(1) = fYcFm(1, 8)
                fXc(2) = fXcFm(1, 10) : fYc(2) = fYcFm(1, 10)
                fXc(3) = fXcFm(2, 10) : fYc(3) = fYcFm(2, 10)
                .DrawPolygon(4, fXc, fYc)
            ElseIf (fAn > 0 And fAn < PI) Then   'Fan is in Opened state
                'Motor outer dimensions                              
                .DrawEllipse(0, (fYcFm(1, 14) - fYcFm(0, 14)) * Math.Sin(fAn), fYcFm(1, 14) - fYcFm(0, 14), 0, 360, fXcFm(0, 14), fYcFm(0, 14))

                'Steady Pillow block
                .DrawEllipse(0, fYcFm(1, 13) - fYcFm(1, 12), (fYcFm(1, 13) - fYcFm(1, 12)) * Math.Cos(fAn), 0, 360, fXcFm(1, 12), fYcFm(1, 12))
                ' This is the opened branch, in effect fAn from 1.5° to 178.5° (0.02619 to 3.11667
                ' rad), because the first test already took the rest of 0..PI. For a round part at
                ' point k, one axis is the distance fYcFm(1,k) - fYcFm(0,k) and the other is that
                ' distance times Sin(fAn): with distance 10 and fAn = 0.5238 (about 30°), Sin ≈
                ' 0.5, giving 5 by 10. The pillow block ellipses here instead scale the point
                ' 12-to-13 height by Cos(fAn).
                .DrawEllipse(0, fYcFm(1, 13) - fYcFm(1, 12), (fYcFm(1, 13) - fYcFm(1, 12)) * Math.Cos(fAn), 0, 360, fXcFm(2, 12), fYcFm(2, 12))

                'upper support
                .ObjectSelect(objPen)
                ' In this branch the upper supports, motor and bearings are drawn before the deck,
                ' supports and legs; the last branch draws the same set in the reverse order.
                fXc(0) = fXcFm(2, 9) : fYc(0) = fYcFm(2, 9)
                fXc(1) = fXcFm(1, 9) : fYc(1) = fYcFm(1, 9)
                fXc(2) = fXcFm(1, 14) : fYc(2) = fYcFm(1, 14)
                fXc(3) = fXcFm(2, 14) : fYc(3) = fYcFm(2, 14)
                .DrawPolygon(4, fXc, fYc)

                'upper support
                fXc(0) = fXcFm(2, 11) : fYc(0) = fYcFm(2, 11)
                fXc(1) = fXcFm(1, 11) : fYc(1) = fYcFm(1, 11)
                fXc(2) = fXcFm(1, 13) : fYc(2) = fYcFm(1, 13)
                fXc(3) = fXcFm(2, 13) : fYc(3) = fYcFm(2, 13)
                .DrawPolygon(4, fXc, fYc)

                'lower support
                .ObjectSelect(objPen)
                ' The ring at point 13 is drawn before the side lines from 11 to 13 that run up to
                ' it.
                .DrawEllipse(0, (fYcFm(1, 13) - fYcFm(0, 13)) * Math.Sin(fAn), fYcFm(1, 13) - fYcFm(0, 13), 0, 360, fXcFm(0, 13), fYcFm(0, 13))
                .DrawLine(fXcFm(1, 11), fYcFm(1, 11), fXcFm(1, 13), fYcFm(1, 13))
                .DrawLine(fXcFm(2, 11), fYcFm(2, 11), fXcFm(2, 13), fYcFm(2, 13))

                .DrawEllipse(0, (fYcFm(1, 11) - fYcFm(0, 11)) * Math.Sin(fAn), fYcFm(1, 11) - fYcFm(0, 11), 0, 360, fXcFm(0, 11), fYcFm(0, 11))
                .DrawEllipse(0, (fYcFm(1, 10) - fYcFm(0, 10)) * Math.Sin(fAn), fYcFm(1, 10) - fYcFm(0, 10), 0, 360, fXcFm(0, 10), fYcFm(0, 10))
                'Motor
                .ObjectSelect(objPen)
                fXc(0) = fXcFm(2, 8) : fYc(0) = fYcFm(2, 8)
                fXc(1) = fXcFm(1, 8) : fYc(1) = fYcFm(1, 8)
                fXc(2) = fXcFm(1, 10) : fYc(2) = fYcFm(1, 10)
                fXc(3) = fXcFm(2, 10) : fYc(3) = fYcFm(2, 10)
                .DrawPolygon(4, fXc, fYc)

                'Thrust Pillow block
                .ObjectSelect(objPen)
                .DrawLine(fXcFm(1, 8), fYcFm(1, 8), fXcFm(1, 10), fYcFm(1, 10))
                .DrawLine(fXcFm(2, 8), fYcFm(2, 8), fXcFm(2, 10), fYcFm(2, 10))
                .DrawEllipse(0, (fYcFm(1, 8) - fYcFm(0, 8)) * Math.Sin(fAn), fYcFm(1, 8) - fYcFm(0, 8), 0, 360, fXcFm(0, 8), fYcFm(0, 8))

                .DrawEllipse(0, (fYcFm(1, 7) - fYcFm(0, 7)) * Math.Sin(fAn), fYcFm(1, 7) - fYcFm(0, 7), 0, 360, fXcFm(0, 7), fYcFm(0, 7))

                'deck
                .DrawEllipse(0, (fYcFm(1, 5) - fYcFm(0, 5)) * Math.Sin(fAn), fYcFm(1, 5) - fYcFm(0, 5), 0, 360, fXcFm(0, 5), fYcFm(0, 5))

                ' The foundation bolt ellipses at point 4 use the height from point 4 to point 5
                ' scaled by Cos(fAn), and they are centred on each side row rather than on row 0.
                .DrawEllipse(0, fYcFm(1, 5) - fYcFm(1, 4), (fYcFm(1, 5) - fYcFm(1, 4)) * Math.Cos(fAn), 0, 360, fXcFm(1, 4), fYcFm(1, 4))
                .DrawEllipse(0, fYcFm(2, 4) - fYcFm(2, 5), (fYcFm(2, 4) - fYcFm(2, 5)) * Math.Cos(fAn), 0, 360, fXcFm(2, 4), fYcFm(2, 4))
                'Supports
                .ObjectSelect(objPen)
                fXc(0) = fXcFm(2, 3) : fYc(0) = fYcFm(2, 3)
                fXc(1) = fXcFm(1, 3) : fYc(1) = fYcFm(1, 3)
                fXc(2) = fXcFm(1, 6) : fYc(2) = fYcFm(1, 6)
                fXc(3) = fXcFm(2, 6) : fYc(3) = fYcFm(2, 6)
                .DrawPolygon(4, fXc, fYc)
                fXc(0) = fXcFm(2, 5) : fYc(0) = fYcFm(2, 5)
                fXc(1) = fXcFm(1, 5) : fYc(1) = fYcFm(1, 5)
                fXc(2) = fXcFm(1, 7) : fYc(2) = fYcFm(1, 7)
                fXc(3) = fXcFm(2, 7) : fYc(3) = fYcFm(2, 7)
                .DrawPolygon(4, fXc, fYc)
                .ObjectSelect(objPen)
                .DrawLine(fXcFm(1, 5), fYcFm(1, 5), fXcFm(1, 7), fYcFm(1, 7))
                .DrawLine(fXcFm(2, 5), fYcFm(2, 5), fXcFm(2, 7), fYcFm(2, 7))
                'Foundation bolts
                .DrawEllipse(0, (fYcFm(1, 3) - fYcFm(0, 3)) * Math.Sin(fAn), fYcFm(1, 3) - fYcFm(0, 3), 0, 360, fXcFm(0, 3), fYcFm(0, 3))

                .DrawEllipse(0, (fYcFm(1, 2) - fYcFm(0, 2)) * Math.Sin(fAn), fYcFm(1, 2) - fYcFm(0, 2), 0, 360, fXcFm(0, 2), fYcFm(0, 2))
                'Legs
                fXc(0) = fXcFm(2, 1) : fYc(0) = fYcFm(2, 1)
                fXc(1) = fXcFm(1, 1) : fYc(1) = fYcFm(1, 1)
                fXc(2) = fXcFm(1, 2) : fYc(2) = fYcFm(1, 2)
                fXc(3) = fXcFm(2, 2) : fYc(3) = fYcFm(2, 2)
                .DrawPolygon(4, fXc, fYc)

                ' The ellipse at the leg base, point 1, comes last here, after the leg polygon;
                ' the last branch draws it first.
                .DrawEllipse(0, (fYcFm(1, 1) - fYcFm(0, 1)) * Math.Sin(fAn), fYcFm(1, 1) - fYcFm(0, 1), 0, 360, fXcFm(0, 1), fYcFm(0, 1))
            Else
                'Foundation bolts
                .DrawEllipse(0, (fYcFm(1, 1) - fYcFm(0, 1)) * Math.Sin(fAn), fYcFm(1, 1) - fYcFm(0, 1), 0, 360, fXcFm(0, 1), fYcFm(0, 1))
                'Legs
                fXc(0) = fXcFm(2, 1) : fYc(0) = fYcFm(2, 1)
                ' The remaining angles reach this branch: from 181.5° to 358.5° (3.16905 to
                ' 6.25953 rad), and those two exact boundary values as well, since 181.5° already
                ' exceeds PI. Parts are drawn from the legs upward, with the same ellipse and
                ' polygon forms as the opened branch.
                fXc(1) = fXcFm(1, 1) : fYc(1) = fYcFm(1, 1)
                fXc(2) = fXcFm(1, 2) : fYc(2) = fYcFm(1, 2)
                fXc(3) = fXcFm(2, 2) : fYc(3) = fYcFm(2, 2)
                .DrawPolygon(4, fXc, fYc)
                .DrawEllipse(0, (fYcFm(1, 2) - fYcFm(0, 2)) * Math.Sin(fAn), fYcFm(1, 2) - fYcFm(0, 2), 0, 360, fXcFm(0, 2), fYcFm(0, 2))

                .DrawEllipse(0, (fYcFm(1, 3) - fYcFm(0, 3)) * Math.Sin(fAn), fYcFm(1, 3) - fYcFm(0, 3), 0, 360, fXcFm(0, 3), fYcFm(0, 3))
                'deck
                .DrawEllipse(0, fYcFm(1, 5) - fYcFm(1, 4), (fYcFm(1, 5) - fYcFm(1, 4)) * Math.Cos(fAn), 0, 360, fXcFm(1, 4), fYcFm(1, 4))
                .DrawEllipse(0, fYcFm(2, 4) - fYcFm(2, 5), (fYcFm(2, 4) - fYcFm(2, 5)) * Math.Cos(fAn), 0, 360, fXcFm(2, 4), fYcFm(2, 4))
                'Supports
                .ObjectSelect(objPen)
                fXc(0) = fXcFm(2, 3) : fYc(0) = fYcFm(2, 3)
                fXc(1) = fXcFm(1, 3) : fYc(1) = fYcFm(1, 3)
                fXc(2) = fXcFm(1, 6) : fYc(2) = fYcFm(1, 6)
                fXc(3) = fXcFm(2, 6) : fYc(3) = fYcFm(2, 6)
                .DrawPolygon(4, fXc, fYc)
                fXc(0) = fXcFm(2, 5) : fYc(0) = fYcFm(2, 5)
                fXc(1) = fXcFm(1, 5) : fYc(1) = fYcFm(1, 5)
                fXc(2) = fXcFm(1, 7) : fYc(2) = fYcFm(1, 7)
                fXc(3) = fXcFm(2, 7) : fYc(3) = fYcFm(2, 7)
                .DrawPolygon(4, fXc, fYc)

                .ObjectSelect(objPen)
                ' The ellipses at points 5 and 7 are drawn before the side lines that join them,
                ' which keeps to the bottom-up order.
                .DrawEllipse(0, (fYcFm(1, 5) - fYcFm(0, 5)) * Math.Sin(fAn), fYcFm(1, 5) - fYcFm(0, 5), 0, 360, fXcFm(0, 5), fYcFm(0, 5))
                .DrawEllipse(0, (fYcFm(1, 7) - fYcFm(0, 7)) * Math.Sin(fAn), fYcFm(1, 7) - fYcFm(0, 7), 0, 360, fXcFm(0, 7), fYcFm(0, 7))
                .DrawLine(fXcFm(1, 5), fYcFm(1, 5), fXcFm(1, 7), fYcFm(1, 7))
                .DrawLine(fXcFm(2, 5), fYcFm(2, 5), fXcFm(2, 7), fYcFm(2, 7))
                'Thrust Pillow block
                .DrawEllipse(0, (fYcFm(1, 8) - fYcFm(0, 8)) * Math.Sin(fAn), fYcFm(1, 8) - fYcFm(0, 8), 0, 360, fXcFm(0, 8), fYcFm(0, 8))
                'Motor
                .ObjectSelect(objPen)
                fXc(0) = fXcFm(2, 8) : fYc(0) = fYcFm(2, 8)
                fXc(1) = fXcFm(1, 8) : fYc(1) = fYcFm(1, 8)
                fXc(2) = fXcFm(1, 10) : fYc(2) = fYcFm(1, 10)
                fXc(3) = fXcFm(2, 10) : fYc(3) = fYcFm(2, 10)
                .DrawPolygon(4, fXc, fYc)
                'thrust pillow block
                .ObjectSelect(objPen)
                .DrawEllipse(0, (fYcFm(1, 10) - fYcFm(0, 10)) * Math.Sin(fAn), fYcFm(1, 10) - fYcFm(0, 10), 0, 360, fXcFm(0, 10), fYcFm(0, 10))
                .DrawLine(fXcFm(1, 8), fYcFm(1, 8), fXcFm(1, 10), fYcFm(1, 10))
                .DrawLine(fXcFm(2, 8), fYcFm(2, 8), fXcFm(2, 10), fYcFm(2, 10))

                'lower support
                .DrawEllipse(0, (fYcFm(1, 11) - fYcFm(0, 11)) * Math.Sin(fAn), fYcFm(1, 11) - fYcFm(0, 11), 0, 360, fXcFm(0, 11), fYcFm(0, 11))
                .DrawEllipse(0, fYcFm(1, 13) - fYcFm(1, 12), (fYcFm(1, 13) - fYcFm(1, 12)) * Math.Cos(fAn), 0, 360, fXcFm(1, 12), fYcFm(1, 12))
                .DrawEllipse(0, fYcFm(1, 13) - fYcFm(1, 12), (fYcFm(1, 13) - fYcFm(1, 12)) * Math.Cos(fAn), 0, 360, fXcFm(2, 12), fYcFm(2, 12))
                'upper support
                .ObjectSelect(objPen)
                fXc(0) = fXcFm(2, 9) : fYc(0) = fYcFm(2, 9)
                fXc(1) = fXcFm(1, 9) : fYc(1) = fYcFm(1, 9)
                fXc(2) = fXcFm(1, 14) : fYc(2) = fYcFm(1, 14)
                fXc(3) = fXcFm(2, 14) : fYc(3) = fYcFm(2, 14)
                .DrawPolygon(4, fXc, fYc)

                'upper support
                fXc(0) = fXcFm(2, 11) : fYc(0) = fYcFm(2, 11)
                fXc(1) = fXcFm(1, 11) : fYc(1) = fYcFm(1, 11)
                fXc(2) = fXcFm(1, 13) : fYc(2) = fYcFm(1, 13)
                fXc(3) = fXcFm(2, 13) : fYc(3) = fYcFm(2, 13)
                ' The pen is selected again just before the second upper-support polygon in this
                ' branch, whereas the opened branch selects it before the first one.
                .ObjectSelect(objPen)
                .DrawPolygon(4, fXc, fYc)
                .DrawEllipse(0, (fYcFm(1, 13) - fYcFm(0, 13)) * Math.Sin(fAn), fYcFm(1, 13) - fYcFm(0, 13), 0, 360, fXcFm(0, 13), fYcFm(0, 13))

                'Motor outer dimensions                              
                .DrawEllipse(0, (fYcFm(1, 14) - fYcFm(0, 14)) * Math.Sin(fAn), fYcFm(1, 14) - fYcFm(0, 14), 0, 360, fXcFm(0, 14), fYcFm(0, 14))
                ' The two side lines from 11 to 13 finish the drawing, after the topmost ellipse
                ' at point 14.
                .DrawLine(fXcFm(1, 11), fYcFm(1, 11), fXcFm(1, 13), fYcFm(1, 13))
                .DrawLine(fXcFm(2, 11), fYcFm(2, 11), fXcFm(2, 13), fYcFm(2, 13))
            End If

            ' Releases the brush created at the top. This runs after whichever branch was taken,
            ' because no branch exits early.
            .ObjectDelete(l_hBrush) 'For Deleting Bolts 
        End With

    End Sub


End Module
