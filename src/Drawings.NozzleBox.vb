' Draws one straight segment of an inlet or outlet nozzle in one of three views. The fill comes
' from a brush made from a colour argument, and the outline pen is chosen by the
' simplified-drawing and unit flags. The segment runs from offset point iI to iI+1 in the module's
' nozzle offset arrays, measured from the shell reference point, and is fDi wide. In the XY and XZ
' views it is an axis-aligned box. In the ZY view it is a four-corner polygon turned to the tube
' angle plus the nozzle orientation, built in the shared fXc/fYc arrays.
Imports System.Math
Imports DORLAZADrawUtils

Partial Module Drawings


    ''' <summary>
    ''' sEqp equal to "NzI" selects the inlet arrays and inlet orientation, and any other value
    ''' draws the outlet. iI must leave room for iI+1 in the offset arrays, and iK indexes the X
    ''' offset. A view other than XY, XZ or ZY draws nothing, though the brush is still created and
    ''' deleted.
    ''' </summary>
    Private Sub sb_FNbox(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object, ByRef sEqp As Object, ByRef iI As Object, ByRef iK As Object, ByRef fDi As Object, ByRef lCl As Integer)
        Dim sCl As Integer
        Dim lPe As Long
        Dim fPi As Single
        ' 22/7 stands in for pi, so angle limits such as 0.7 * fPi / 180 are degrees turned into
        ' radians (0.7 degrees is about 0.0122).
        fPi = 22 / 7

        ' The brush is made for this call only and freed by ObjectDelete at the end; the pen is an
        ' existing handle that is only selected.
        sCl = Drawing.BrushCreate(lCl)
        ' The grey pen is used only when simplification is on and the unit is 3 or 4; every other
        ' case uses hdcPen2.
        If mSimplifyDrawing And (mCurrentUnit = 3 Or mCurrentUnit = 4) Then
            lPe = hdcPenGrey
        Else
            lPe = hdcPen2
        End If

        With Drawing
            .ObjectSelect(sCl)
            .ObjectSelect(lPe)
            Select Case sView
                Case "XY"
                    If sEqp = "NzI" Then
                        .ObjectSelect(lPe)
                        ' The box is fDi wide, centred on the nozzle's X offset, and runs from Y
                        ' offset iI to iI+1. Its two long edges are stroked next, and the short
                        ' ends only when the angle tests below pass.
                        .DrawBoxFilled(fXcSf1 + fDfXcNzI(iK) - fDi / 2, fYcSf1 + fDfYcNzI(iI), fXcSf1 + fDfXcNzI(iK) + fDi / 2, fYcSf1 + fDfYcNzI(iI + 1))
                        .ObjectSelect(lPe)
                        .DrawLine(fXcSf1 + fDfXcNzI(iK) - fDi / 2, fYcSf1 + fDfYcNzI(iI), fXcSf1 + fDfXcNzI(iK) - fDi / 2, fYcSf1 + fDfYcNzI(iI + 1))
                        .DrawLine(fXcSf1 + fDfXcNzI(iK) + fDi / 2, fYcSf1 + fDfYcNzI(iI), fXcSf1 + fDfXcNzI(iK) + fDi / 2, fYcSf1 + fDfYcNzI(iI + 1))
                        ' For the first segment, only its start cap is drawn, and only when fAnTu1
                        ' is within 0.7 degrees of zero. Later segments get both caps when fAnTu1
                        ' plus the inlet orientation lies between 89.3 and 90.7 degrees, about
                        ' 1.5592 to 1.5837 rad with 22/7.
                        If iI = 1 Then
                            If fAnTu1 > -0.7 * fPi / 180 And fAnTu1 < 0.7 * fPi / 180 Then
                                .DrawLine(fXcSf1 + fDfXcNzI(iK) - fDi / 2, fYcSf1 + fDfYcNzI(iI), fXcSf1 + fDfXcNzI(iK) + fDi / 2, fYcSf1 + fDfYcNzI(iI))
                            End If
                        Else
                            If fAnTu1 + Dataset.InletNozzleOrientation > 89.3 * fPi / 180 And fAnTu1 + Dataset.InletNozzleOrientation < 90.7 * fPi / 180 Then
                                .DrawLine(fXcSf1 + fDfXcNzI(iK) - fDi / 2, fYcSf1 + fDfYcNzI(iI), fXcSf1 + fDfXcNzI(iK) + fDi / 2, fYcSf1 + fDfYcNzI(iI))
                                .DrawLine(fXcSf1 + fDfXcNzI(iK) - fDi / 2, fYcSf1 + fDfYcNzI(iI + 1), fXcSf1 + fDfXcNzI(iK) + fDi / 2, fYcSf1 + fDfYcNzI(iI + 1))
                            End If
                        End If
                    Else
                        .ObjectSelect(lPe)
                        .DrawBoxFilled(fXcSf1 + fDfXcNzO(iK) - fDi / 2, fYcSf1 + fDfYcNzO(iI), fXcSf1 + fDfXcNzO(iK) + fDi / 2, fYcSf1 + fDfYcNzO(iI + 1))
                        .ObjectSelect(lPe)
                        .DrawLine(fXcSf1 + fDfXcNzO(iK) - fDi / 2, fYcSf1 + fDfYcNzO(iI), fXcSf1 + fDfXcNzO(iK) - fDi / 2, fYcSf1 + fDfYcNzO(iI + 1))
                        .DrawLine(fXcSf1 + fDfXcNzO(iK) + fDi / 2, fYcSf1 + fDfYcNzO(iI), fXcSf1 + fDfXcNzO(iK) + fDi / 2, fYcSf1 + fDfYcNzO(iI + 1))
                        If iI = 1 Then
                            If fAnTu1 > -0.7 * fPi / 180 And fAnTu1 < 0.7 * fPi / 180 Then
                                .DrawLine(fXcSf1 + fDfXcNzO(iK) - fDi / 2, fYcSf1 + fDfYcNzO(iI), fXcSf1 + fDfXcNzO(iK) + fDi / 2, fYcSf1 + fDfYcNzO(iI))
                            End If
                        Else
                            ' The outlet mirrors the inlet test with a window around -90 degrees,
                            ' from -90.7 to -89.3.
                            If fAnTu1 + Dataset.OutletNozzleOrientation < -89.3 * fPi / 180 And fAnTu1 + Dataset.OutletNozzleOrientation > -90.7 * fPi / 180 Then
                                .DrawLine(fXcSf1 + fDfXcNzO(iK) - fDi / 2, fYcSf1 + fDfYcNzO(iI), fXcSf1 + fDfXcNzO(iK) + fDi / 2, fYcSf1 + fDfYcNzO(iI))
                                .DrawLine(fXcSf1 + fDfXcNzO(iK) - fDi / 2, fYcSf1 + fDfYcNzO(iI + 1), fXcSf1 + fDfXcNzO(iK) + fDi / 2, fYcSf1 + fDfYcNzO(iI + 1))
                            End If
                        End If
                    End If
                ' The same box with Z offsets in place of Y; this view never draws end caps.
                Case "XZ"
                    If sEqp = "NzI" Then
                        .ObjectSelect(lPe)
                        .DrawBoxFilled(fXcSf1 + fDfXcNzI(iK) - fDi / 2, fZcSf1 + fDfZcNzI(iI), fXcSf1 + fDfXcNzI(iK) + fDi / 2, fZcSf1 + fDfZcNzI(iI + 1))
                        .ObjectSelect(lPe)
                        .DrawLine(fXcSf1 + fDfXcNzI(iK) - fDi / 2, fZcSf1 + fDfZcNzI(iI), fXcSf1 + fDfXcNzI(iK) - fDi / 2, fZcSf1 + fDfZcNzI(iI + 1))
                        .DrawLine(fXcSf1 + fDfXcNzI(iK) + fDi / 2, fZcSf1 + fDfZcNzI(iI), fXcSf1 + fDfXcNzI(iK) + fDi / 2, fZcSf1 + fDfZcNzI(iI + 1))
                    Else
                        .ObjectSelect(lPe)
                        .DrawBoxFilled(fXcSf1 + fDfXcNzO(iK) - fDi / 2, fZcSf1 + fDfZcNzO(iI), fXcSf1 + fDfXcNzO(iK) + fDi / 2, fZcSf1 + fDfZcNzO(iI + 1))
                        .ObjectSelect(lPe)
                        .DrawLine(fXcSf1 + fDfXcNzO(iK) - fDi / 2, fZcSf1 + fDfZcNzO(iI), fXcSf1 + fDfXcNzO(iK) - fDi / 2, fZcSf1 + fDfZcNzO(iI + 1))
                        .DrawLine(fXcSf1 + fDfXcNzO(iK) + fDi / 2, fZcSf1 + fDfZcNzO(iI), fXcSf1 + fDfXcNzO(iK) + fDi / 2, fZcSf1 + fDfZcNzO(iI + 1))
                    End If
                Case "ZY"
                    If sEqp = "NzI" Then
                        If iI = 1 Then
                            ' Corners 0 and 3 sit at point iI and corners 1 and 2 at iI+1, on
                            ' opposite sides, so the polygon walks 0-1-2-3 round the outline. The
                            ' first segment's start edge lies along angle fAnTu1, stretched by
                            ' 1/sin(orientation) so it still spans the tube's width. At 90
                            ' degrees, sin is 1 and the half-width stays fDi/2; at 30 degrees, sin
                            ' is 0.5 and it doubles to fDi.
                            fXc(0) = fZcSf1 + fDfZcNzI(iI) - (fDi / 2 * Cos(fAnTu1)) / Sin(Dataset.InletNozzleOrientation)
                            fYc(0) = fYcSf1 + fDfYcNzI(iI) - (fDi / 2 * Sin(fAnTu1)) / Sin(Dataset.InletNozzleOrientation)
                            fXc(3) = fZcSf1 + fDfZcNzI(iI) + (fDi / 2 * Cos(fAnTu1)) / Sin(Dataset.InletNozzleOrientation)
                            fYc(3) = fYcSf1 + fDfYcNzI(iI) + (fDi / 2 * Sin(fAnTu1)) / Sin(Dataset.InletNozzleOrientation)
                        Else
                            ' Later corners sit fDi/2 either side of the tube line, at right
                            ' angles to fAnTu1 + orientation.
                            fXc(0) = fZcSf1 + fDfZcNzI(iI) - (fDi / 2 * Sin(fAnTu1 + Dataset.InletNozzleOrientation))
                            fYc(0) = fYcSf1 + fDfYcNzI(iI) + (fDi / 2 * Cos(fAnTu1 + Dataset.InletNozzleOrientation))
                            fXc(3) = fZcSf1 + fDfZcNzI(iI) + (fDi / 2 * Sin(fAnTu1 + Dataset.InletNozzleOrientation))
                            fYc(3) = fYcSf1 + fDfYcNzI(iI) - (fDi / 2 * Cos(fAnTu1 + Dataset.InletNozzleOrientation))
                        End If
                        fXc(1) = fZcSf1 + fDfZcNzI(iI + 1) - (fDi / 2 * Sin(fAnTu1 + Dataset.InletNozzleOrientation))
                        fYc(1) = fYcSf1 + fDfYcNzI(iI + 1) + (fDi / 2 * Cos(fAnTu1 + Dataset.InletNozzleOrientation))
                        fXc(2) = fZcSf1 + fDfZcNzI(iI + 1) + (fDi / 2 * Sin(fAnTu1 + Dataset.InletNozzleOrientation))
                        fYc(2) = fYcSf1 + fDfYcNzI(iI + 1) - (fDi / 2 * Cos(fAnTu1 + Dataset.InletNozzleOrientation))
                        .DrawPolygon(4, fXc, fYc)
                    Else
                        If iI = 1 Then
                            ' Abs keeps the stretch factor positive for negative outlet
                            ' orientations, so -90 degrees gives a factor of 1.
                            fXc(0) = fZcSf1 + fDfZcNzO(iI) - (fDi / 2 * Cos(fAnTu1)) / Abs(Sin(Dataset.OutletNozzleOrientation))
                            fYc(0) = fYcSf1 + fDfYcNzO(iI) - (fDi / 2 * Sin(fAnTu1)) / Abs(Sin(Dataset.OutletNozzleOrientation))
                            fXc(3) = fZcSf1 + fDfZcNzO(iI) + (fDi / 2 * Cos(fAnTu1)) / Abs(Sin(Dataset.OutletNozzleOrientation))
                            fYc(3) = fYcSf1 + fDfYcNzO(iI) + (fDi / 2 * Sin(fAnTu1)) / Abs(Sin(Dataset.OutletNozzleOrientation))
                        Else
                            ' The signs are the reverse of the inlet branch, so with a negative
                            ' orientation corner 0 lands on the same side as the first-segment
                            ' corner 0. For example, with fAnTu1 = 0 and orientation -90 degrees,
                            ' Sin gives -1 and both corners sit at Z - fDi/2.
                            fXc(0) = fZcSf1 + fDfZcNzO(iI) + (fDi / 2 * Sin(fAnTu1 + Dataset.OutletNozzleOrientation))
                            fYc(0) = fYcSf1 + fDfYcNzO(iI) - (fDi / 2 * Cos(fAnTu1 + Dataset.OutletNozzleOrientation))
                            fXc(3) = fZcSf1 + fDfZcNzO(iI) - (fDi / 2 * Sin(fAnTu1 + Dataset.OutletNozzleOrientation))
                            fYc(3) = fYcSf1 + fDfYcNzO(iI) + (fDi / 2 * Cos(fAnTu1 + Dataset.OutletNozzleOrientation))
                        End If
                        fXc(1) = fZcSf1 + fDfZcNzO(iI + 1) + (fDi / 2 * Sin(fAnTu1 + Dataset.OutletNozzleOrientation))
                        fYc(1) = fYcSf1 + fDfYcNzO(iI + 1) - (fDi / 2 * Cos(fAnTu1 + Dataset.OutletNozzleOrientation))
                        fXc(2) = fZcSf1 + fDfZcNzO(iI + 1) - (fDi / 2 * Sin(fAnTu1 + Dataset.OutletNozzleOrientation))
                        fYc(2) = fYcSf1 + fDfYcNzO(iI + 1) + (fDi / 2 * Cos(fAnTu1 + Dataset.OutletNozzleOrientation))
                        ' DrawPolygon reads only the first four entries of the shared arrays,
                        ' which this branch has just overwritten.
                        .DrawPolygon(4, fXc, fYc)
                    End If
            End Select
            ' This frees the brush created at the start; a view outside the three cases still
            ' reaches this line.
            .ObjectDelete(sCl)
        End With
    End Sub

End Module
