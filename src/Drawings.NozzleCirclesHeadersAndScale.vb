' Draws nozzle ends as ellipses and header boxes for each bundle and bay, and sets the world
' window that maps model coordinates onto the picture. sb_IPictureScale takes the unit extents
' (fXcUnMn to fZcUnMx), pads them, fits them to the preferred aspect ratio and the page margins,
' and then calls Define_Mapping. It also derives the dimension size fDlDmUn. sb_MHeaders walks
' bays and bundles, storing each bundle's X origin in the shared fXcSf1 and the bay index in
' mCurrentUnit before it calls sb_Fbox. sb_FNcir reads fXcSf1, the nozzle offset arrays and the
' tilt fAnTu1 to place each ellipse and flatten it.
Option Strict Off
Option Explicit On
Imports System.Math
Imports AspenTech.EDR.Drawing
Imports ATVDrawUtils

Partial Module Drawings

    ''' <summary>
    ''' Draws one nozzle as a filled ellipse centred at the bundle origin plus the offsets
    ''' fDfXc…(iK) and fDfYc…(iI) or fDfZc…(iI). "NzI" selects the inlet arrays and orientation, and
    ''' any other sEqp selects the outlet ones. One half-axis is fDi/2; the other is fDi/2 scaled by
    ''' the sine or cosine of the viewing angle, so a tilted face appears foreshortened.
    ''' </summary>
    Private Sub sb_FNcir(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object, ByRef sEqp As Object, ByRef iI As Object, ByRef iK As Object, ByRef fDi As Object, ByRef lCl As Integer)

        Dim hBr As Integer
        Dim hNw As Integer
        Dim fPi As Single
        ' Angle thresholds below are written in degrees and multiplied by fPi / 180, so 0.7
        ' degrees becomes about 0.01222 radians.
        fPi = 3.142857

        hBr = Drawing.BrushCreate(lCl)
        ' mCurrentUnit is set elsewhere, for example to the bay index by sb_MHeaders, so bays 3
        ' and 4 of a simplified drawing get the grey pen.
        If mSimplifyDrawing And (mCurrentUnit = 3 Or mCurrentUnit = 4) Then
            hNw = hdcPenGrey
        Else
            hNw = hdcPen2
        End If
        Drawing.ObjectSelect(hBr)
        Drawing.ObjectSelect(hNw)

        Select Case sView
            Case "XY"
                If sEqp = "NzI" Then
                    ' Row 1 uses the tilt fAnTu1 alone; other rows add the dataset's nozzle
                    ' orientation to it before taking the sine or cosine.
                    If iI = 1 Then
                        ' Within 0.7 of zero tilt (fPi / 180 scales a degree value) the ellipse's
                        ' minor axis fDi/2*Sin would almost vanish, so a flat line of width fDi is
                        ' drawn instead.
                        If fAnTu1 > -0.7 * fPi / 180 And fAnTu1 < 0.7 * fPi / 180 Then
                            Drawing.DrawLine((fXcSf1 + fDfXcNzI(iK)) - fDi / 2, fYcSf1 + fDfYcNzI(iI), (fXcSf1 + fDfXcNzI(iK)) + fDi / 2, fYcSf1 + fDfYcNzI(iI))
                        Else
                            ' Example: fAnTu1 of 30 degrees (about 0.5236 radians) and fDi = 50
                            ' give half-axes of 25 and 25 × 0.5 = 12.5.
                            Drawing.DrawEllipse(0, fDi / 2, fDi / 2 * Sin(fAnTu1), 0, 360, fXcSf1 + fDfXcNzI(iK), fYcSf1 + fDfYcNzI(iI))
                        End If
                    Else
                        ' A combined angle within 0.7 degrees of +90 makes the cosine nearly zero,
                        ' so a line of width fDi replaces the degenerate ellipse.
                        If (fAnTu1 + Dataset.InletNozzleOrientation) > 89.3 * fPi / 180 And (fAnTu1 + Dataset.InletNozzleOrientation) < 90.7 * fPi / 180 Then
                            Drawing.DrawLine((fXcSf1 + fDfXcNzI(iK)) - fDi / 2, fYcSf1 + fDfYcNzI(iI), (fXcSf1 + fDfXcNzI(iK)) + fDi / 2, fYcSf1 + fDfYcNzI(iI))
                        Else
                            Drawing.DrawEllipse(0, fDi / 2, fDi / 2 * Cos(fAnTu1 + Dataset.InletNozzleOrientation), 0, 360, fXcSf1 + fDfXcNzI(iK), fYcSf1 + fDfYcNzI(iI))
                        End If
                    End If
                Else
                    If iI = 1 Then
                        If fAnTu1 > -0.7 * fPi / 180 And fAnTu1 < 0.7 * fPi / 180 Then
                            Drawing.DrawLine((fXcSf1 + fDfXcNzO(iK)) - fDi / 2, fYcSf1 + fDfYcNzO(iI), (fXcSf1 + fDfXcNzO(iK)) + fDi / 2, fYcSf1 + fDfYcNzO(iI))
                        Else
                            Drawing.DrawEllipse(0, fDi / 2, fDi / 2 * Sin(fAnTu1), 0, 360, fXcSf1 + fDfXcNzO(iK), fYcSf1 + fDfYcNzO(iI))
                        End If
                    Else
                        ' For outlets, the flat case is a combined angle within 0.7 degrees of −90
                        ' rather than +90.
                        If (fAnTu1 + Dataset.OutletNozzleOrientation) < -89.3 * fPi / 180 And (fAnTu1 + Dataset.OutletNozzleOrientation) > -90.7 * fPi / 180 Then
                            Drawing.DrawLine((fXcSf1 + fDfXcNzO(iK)) - fDi / 2, fYcSf1 + fDfYcNzO(iI), (fXcSf1 + fDfXcNzO(iK)) + fDi / 2, fYcSf1 + fDfYcNzO(iI))
                        Else
                            Drawing.DrawEllipse(0, fDi / 2, fDi / 2 * Cos(fAnTu1 + Dataset.OutletNozzleOrientation), 0, 360, fXcSf1 + fDfXcNzO(iK), fYcSf1 + fDfYcNzO(iI))
                        End If
                    End If
                End If
            ' In the XZ view, row 1 uses the cosine and other rows use the sine, the reverse of
            ' XY. No line is substituted, so a zero factor is passed straight to DrawEllipse.
            Case "XZ"
                If sEqp = "NzI" Then
                    If iI = 1 Then
                        Drawing.DrawEllipse(0, fDi / 2, fDi / 2 * Cos(fAnTu1), 0, 360, fXcSf1 + fDfXcNzI(iK), fZcSf1 + fDfZcNzI(iI))
                    Else
                        Drawing.DrawEllipse(0, fDi / 2, fDi / 2 * Sin(fAnTu1 + Dataset.InletNozzleOrientation), 0, 360, fXcSf1 + fDfXcNzI(iK), fZcSf1 + fDfZcNzI(iI))
                    End If
                Else
                    If iI = 1 Then
                        Drawing.DrawEllipse(0, fDi / 2, fDi / 2 * Cos(fAnTu1), 0, 360, fXcSf1 + fDfXcNzO(iK), fZcSf1 + fDfZcNzO(iI))
                    Else
                        Drawing.DrawEllipse(0, fDi / 2, fDi / 2 * Sin(fAnTu1 + Dataset.OutletNozzleOrientation), 0, 360, fXcSf1 + fDfXcNzO(iK), fZcSf1 + fDfZcNzO(iI))
                    End If
                End If
        End Select

        ' Only the brush created here is deleted; the selected pen is one of the existing module
        ' handles.
        Drawing.ObjectDelete(hBr)
    End Sub

    ''' <summary>
    ''' Places and colours header boxes through sb_Fbox for the given view and header ("HdI" or
    ''' "HdO"). The sign of the tilt fAnTu1 decides which box ranges and colours are drawn.
    ''' </summary>
    Private Sub sb_MHeaders(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object, ByRef sEqp As Object)

        Dim iI As Short
        Dim iK As Short

        Dim fPi As Single
        fPi = 3.142857
        Dim iMxI As Short
        Dim iMxK As Short
        Select Case sView
            Case "XY"
                iMxK = Dataset.NumberOfBaysPerUnit
                For iK = 1 To iMxK
                    ' mCurrentUnit carries the bay index, which sb_FNcir uses to choose its pen.
                    mCurrentUnit = iK
                    iMxI = Dataset.NumberOfBundlesPerBay
                    For iI = 1 To iMxI
                        ' Example: OriginOffsetX 0, fXdSfW 100, bundle clearance 10, 2 bundles per
                        ' bay and bay clearance 50. Bundle 2 of bay 2 then gets 0 + 110 + (2 × 110
                        ' − 10 + 50) = 370; bay 1 ends at 210 and bay 2 starts at 260.
                        fXcSf1 = Dataset.OriginOffsetX + (iI - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + (iK - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                        If sEqp = "HdI" Then
                            ' A dead band of ±0.1 degrees counts as level. Level inlet headers
                            ' draw only the 1–6 range.
                            If fAnTu1 < -0.1 * fPi / 180 Then
                                sb_Fbox(Drawing, Dataset, "XY", "HdI", 1, 6, lClHdS)
                                sb_Fbox(Drawing, Dataset, "XY", "HdI", 1, 4, lClHdL)
                            ElseIf fAnTu1 > 0.1 * fPi / 180 Then
                                sb_Fbox(Drawing, Dataset, "XY", "HdI", 1, 6, lClHdS)
                                sb_Fbox(Drawing, Dataset, "XY", "HdI", 5, 8, lClHdU)
                            Else
                                sb_Fbox(Drawing, Dataset, "XY", "HdI", 1, 6, lClHdS)
                            End If
                        ElseIf sEqp = "HdO" Then
                            ' In the XY view, a level outlet header draws nothing because neither
                            ' branch matches.
                            If fAnTu1 < -0.1 * fPi / 180 Then
                                sb_Fbox(Drawing, Dataset, "XY", "HdO", 1, 4, lClHdL)
                            ElseIf fAnTu1 > 0.1 * fPi / 180 Then
                                sb_Fbox(Drawing, Dataset, "XY", "HdO", 5, 8, lClHdU)
                            End If
                        End If
                        ' With iSwBn = 1, the loop counters are pushed to their limits, so only
                        ' the first bundle of the first bay is drawn.
                        If iSwBn = 1 Then
                            iI = Dataset.NumberOfBundlesPerBay
                        End If
                    Next
                    If iSwBn = 1 Then
                        iK = Dataset.NumberOfBaysPerUnit
                    End If
                Next
            Case "XZ"
                iMxK = Dataset.NumberOfBaysPerUnit
                For iK = 1 To iMxK
                    mCurrentUnit = iK
                    iMxI = Dataset.NumberOfBundlesPerBay
                    For iI = 1 To iMxI
                        fXcSf1 = Dataset.OriginOffsetX + (iI - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + (iK - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                        If sEqp = "HdI" Then
                            If fAnTu1 < -0.1 * fPi / 180 Then
                                sb_Fbox(Drawing, Dataset, "XZ", "HdI", 5, 8, lClHdU)
                                sb_Fbox(Drawing, Dataset, "XZ", "HdI", 1, 6, lClHdS)
                            ElseIf fAnTu1 > 0.1 * fPi / 180 Then
                                sb_Fbox(Drawing, Dataset, "XZ", "HdI", 5, 8, lClHdU)
                            Else
                                sb_Fbox(Drawing, Dataset, "XZ", "HdI", 5, 8, lClHdU)
                            End If
                        ElseIf sEqp = "HdO" Then
                            If fAnTu1 < -0.1 * fPi / 180 Then
                                sb_Fbox(Drawing, Dataset, "XZ", "HdO", 5, 8, lClHdU)
                            ElseIf fAnTu1 > 0.1 * fPi / 180 Then
                                sb_Fbox(Drawing, Dataset, "XZ", "HdO", 5, 8, lClHdU)
                                sb_Fbox(Drawing, Dataset, "XZ", "HdO", 3, 8, lClHdS)
                            Else
                                sb_Fbox(Drawing, Dataset, "XZ", "HdO", 5, 8, lClHdU)
                            End If
                        End If

                        If iSwBn = 1 Then
                            iI = Dataset.NumberOfBundlesPerBay
                        End If
                    Next
                    If iSwBn = 1 Then
                        iK = Dataset.NumberOfBaysPerUnit
                    End If
                Next
            Case "ZX"
                ' The ZX view draws one box at the dataset origin instead of looping over bays and
                ' bundles.
                fXcSf1 = Dataset.OriginOffsetX
                If sEqp = "HdI" Then
                    sb_Fbox(Drawing, Dataset, "ZX", "HdI", 5, 8, lClHdU)
                ElseIf sEqp = "HdO" Then
                    sb_Fbox(Drawing, Dataset, "ZX", "HdO", 5, 8, lClHdU)
                End If
            Case "ZY"
                ' ZY does not set fXcSf1, so it uses whatever value earlier code left there.
                If sEqp = "HdI" Then
                    sb_Fbox(Drawing, Dataset, "ZY", "HdI", 2, 8, lClHdS)
                End If
                If sEqp = "HdO" Then
                    sb_Fbox(Drawing, Dataset, "ZY", "HdO", 2, 8, lClHdS)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Builds the world window for the picture, passes it to Define_Mapping and returns it through
    ''' the ByRef bounds. Views prefixed "b" use the bare unit extents; views prefixed "u" add
    ''' padding measured in elevenths of the unit's span.
    ''' </summary>
    Private Sub sb_IPictureScale(ByRef ACDrawing As ACDrawings, ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As String, ByRef fXdCmOv As Single, ByRef fYdCmOv As Single, ByRef xLeft As Single, ByRef xRight As Single, ByRef YBottom As Single, ByRef yTop As Single)
        ' ++
        ' Name:				sb_IPictureScale
        ' Inputs:			Type			Name			Description
        '					String			sView			X-Y, X-Z, Z-X, Z-Y picture
        '					Single			fXdCmOv			X-Coordinate Cumulated Overall Dimension
        '					Single			fYdCmOv			Y-Coordinate Cumulated Overall Dimension
        ' Outputs:			Type			Name			Description
        '					Single			xLeft			Horizontal and Vertical
        '					Single			xRight			Utility variables
        '					Single			YBottom
        '					Single			yTop
        '--

        Dim iNMaxNz As Short
        Dim fXcMn As Single
        Dim fYcMn As Single
        Dim fXcMx As Single
        Dim fYcMx As Single
        Dim fTmAva As Single
        Dim fXsAPil As Single
        Dim fXs As Single
        Dim fYs As Single
        Const iL1 As Short = 3
        Dim iL2 As Short = 5
        Const iL3 As Short = 7
        Const iR1 As Short = 5
        Const iR2 As Short = 5
        Const iR3 As Short = 6
        Dim iT1 As Short = 4
        Dim iT2 As Short = 2
        Const iT3 As Short = 4
        ' A unit narrower than 200 in X gets ten extra elevenths of padding at the XY top, at the
        ' XZ top and left, and at the XZ bottom.
        If System.Math.Abs(fXcUnMx - fXcUnMn) < 200 Then
            iT1 = iT1 + 10
        End If
        If System.Math.Abs(fXcUnMx - fXcUnMn) < 200 Then
            iT2 = iT2 + 10
        End If
        If System.Math.Abs(fXcUnMx - fXcUnMn) < 200 Then
            iL2 = iL2 + 10
        End If
        ' iNMaxNz is the larger of the inlet and outlet nozzle counts. It grows the bottom padding
        ' of the XY and ZY views by one eleventh per nozzle.
        If Dataset.NumberOfInletNozzles < Dataset.NumberOfOutletNozzles Then
            iNMaxNz = Dataset.NumberOfOutletNozzles
        Else
            iNMaxNz = Dataset.NumberOfInletNozzles
        End If
        Dim iB1 As Short = 3 + iNMaxNz
        Dim iB2 As Short = 6
        Dim iB3 As Short = 4 + iNMaxNz
        If System.Math.Abs(fXcUnMx - fXcUnMn) < 200 Then
            iB2 = iB2 + 10
        End If
        Select Case sView
            Case "bXY"
                fXcMn = fXcUnMn
                fXcMx = fXcUnMx
                fYcMn = fYcUnMn
                fYcMx = fYcUnMx
            Case "bZX"
                ' The bZX view reverses the horizontal axis, running from the Z maximum to the Z
                ' minimum, and uses the X extents vertically.
                fXcMn = fZcUnMx
                fXcMx = fZcUnMn
                fYcMn = fXcUnMn
                fYcMx = fXcUnMx
            Case "bZY"
                fXcMn = fZcUnMn
                fXcMx = fZcUnMx
                fYcMn = fYcUnMn
                fYcMx = fYcUnMx
            Case "uXY"
                ' Example: X extents 0 to 1100 give a span of 1100 and one eleventh of 100. The
                ' window then spans X from −300 to 1600 and Y from fYcUnMn − 400 to fYcUnMx + (3 +
                ' iNMaxNz) × 100.
                fXcMn = fXcUnMn - iL1 * (fXcUnMx - fXcUnMn) / 11
                fXcMx = fXcUnMx + iR1 * (fXcUnMx - fXcUnMn) / 11
                fYcMn = fYcUnMn - iT1 * (fXcUnMx - fXcUnMn) / 11
                fYcMx = fYcUnMx + iB1 * (fXcUnMx - fXcUnMn) / 11
            Case "uXZ"
                fXcMn = fXcUnMn - iL2 * (fXcUnMx - fXcUnMn) / 11
                fXcMx = fXcUnMx + iR2 * (fXcUnMx - fXcUnMn) / 11
                fYcMn = fZcUnMn - iT2 * (fXcUnMx - fXcUnMn) / 11
                fYcMx = fZcUnMx + iB2 * (fXcUnMx - fXcUnMn) / 11
            Case "uZY"
                fXcMn = fZcUnMn - iL3 * (fZcUnMx - fZcUnMn) / 11
                fXcMx = fZcUnMx + iR3 * (fZcUnMx - fZcUnMn) / 11
                fYcMn = fYcUnMn - iT3 * (fZcUnMx - fZcUnMn) / 11
                fYcMx = fYcUnMx + iB3 * (fZcUnMx - fZcUnMn) / 11
        End Select

        ' For positive spans, this only enlarges the window until height/width equals
        ' PreferredAspectRatio. A window that is too wide is extended downward, and one that is
        ' too tall is extended to the right.
        If (fXcMx - fXcMn) * ACDrawing.PreferredAspectRatio > fYcMx - fYcMn Then
            fYcMn = fYcMx - (fXcMx - fXcMn) * ACDrawing.PreferredAspectRatio
        Else
            fXcMx = fXcMn + (fYcMx - fYcMn) / ACDrawing.PreferredAspectRatio
        End If

        ' The window keeps the width fXcMx − fXcMn and is shifted by (LeftMargin − RightMargin)/2
        ' of that width. Equal margins, such as 0.1 and 0.1, keep it centred on (fXcMn + fXcMx)/2.
        xLeft = (fXcMn + fXcMx) / 2 - (Dataset.LeftMargin + 1 - Dataset.RightMargin) / 2 * (fXcMx - fXcMn)
        xRight = (fXcMn + fXcMx) / 2 + (1 - (Dataset.LeftMargin + 1 - Dataset.RightMargin) / 2) * (fXcMx - fXcMn)
        ' In the bZX view, YBottom and yTop keep the values the caller passed in.
        If sView = "bZX" Then
        Else
            YBottom = (fYcMn + fYcMx) / 2 - (Dataset.BottomMargin + 1 - Dataset.TopMargin) / 2 * (fYcMx - fYcMn)
            yTop = (fYcMn + fYcMx) / 2 + (1 - (Dataset.BottomMargin + 1 - Dataset.TopMargin) / 2) * (fYcMx - fYcMn)
        End If

        Drawing.Define_Mapping(xLeft, YBottom, xRight, yTop) ' mapping into picture box coordinate

        ' fDlDmUn is the smaller of two fixed fractions of the window width and height. For
        ' example, width 1000 gives 23.5 and height 500 gives about 26.9, so 23.5 is kept.
        fDlDmUn = 0.02349896480331263 * (xRight - xLeft)
        If 0.05385527876631079 * (yTop - YBottom) < fDlDmUn Then
            fDlDmUn = 0.05385527876631079 * (yTop - YBottom)
        End If

    End Sub

End Module
