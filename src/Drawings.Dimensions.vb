' Adds dimension annotations to one view of a unit drawing: dimension lines, dash-dot centerlines,
' arrows and text labels. The single routine branches on a view code. It reads geometry from the
' Dataset and from module-level position arrays and reference coordinates shared with the rest of
' the Drawings module, which must already hold the laid-out geometry for that view. Each
' measurement is handed to sb_FDimensionH or sb_FDimensionV with an offset, so dimensions that
' share a side are stacked at different distances instead of overlapping.
Imports System.Math
Imports ATVDrawUtils
Imports ATVDrawUtils.EDRDraw

Partial Module Drawings

#Region "Private Methods"
    ''' <summary>
    ''' Draws the dimensions for the view named by sView. The "b" views and any unlisted code draw
    ''' nothing; "uXY", "uXZ" and "uZY" each build their own set. Every path creates the dash-dot
    ''' pen first and deletes it at the end, and fonts made in a branch are deleted inside that
    ''' branch. The routine also writes the module-level fXcSf1 in the "uXZ" branch.
    ''' </summary>
    Private Sub sb_MDimensions(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset,
                               ByRef sView As String)

        Dim x1 As Single, xc As Single, x2 As Single, xt As Single
        Dim y1 As Single, y2 As Single, yt As Single, ym As Single
        Dim z1 As Single, z2 As Single, zt As Single
        Dim nRed As Short
        Dim sTxt As String
        Dim Fact As Single
        Dim PI As Single = CSng(Math.PI)
        Dim OvrPen As Integer
        Dim OldFont As Integer, Font100 As Integer

        ' Scale factor for the printed numbers: 10 when Dataset.Fact is below 100, otherwise 1. It
        ' multiplies the value before rounding in every fan-diameter and tube-length label.
        Fact = If(Dataset.Fact < 100, 10, 1)

        With Drawing
            ' Dash-dot pen for centerlines drawn from fYcUnMn to fYcUnMx. It is deleted after the
            ' Select Case, so every branch must fall through to the end rather than leave early.
            OvrPen = .PenCreate(PS_DASHDOT, 1, RGB(0, 0, 0))
            Select Case sView
                Case "bXY"
                Case "bZX"
                Case "bZY"
                Case "uXY"
                    ' Without shared supports, or with a single bay, each bay is measured on its
                    ' own. With shared supports the second dimension runs to a point halfway
                    ' between neighbouring bays.
                    If Dataset.SharedSupports = False Or Dataset.NumberOfBaysPerUnit = 1 Then
                        ' Both ends are midpoints of two fDfXcLg entries, column 1 for x1 and
                        ' column 2 for x2, offset by the origin.
                        x1 = Dataset.OriginOffsetX + (fDfXcLg(1, 1) + fDfXcLg(2, 1)) / 2.0!
                        x2 = Dataset.OriginOffsetX + (fDfXcLg(1, 2) + fDfXcLg(2, 2)) / 2.0!
                        ' The ninth argument is 1 when more bay dimensions follow (more than one
                        ' bay) and 0 otherwise. The later chained calls use the same pattern.
                        If Dataset.NumberOfBaysPerUnit > 1 Then
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMn, x2, fYcUnMn, fYcUnMn, -3!, 1, 0)
                        Else
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMn, x2, fYcUnMn, fYcUnMn, -3!, 0, 0)
                        End If
                        If Dataset.NumberOfBaysPerUnit > 1 Then
                            x1 = x2
                            ' Bay pitch P = bundles × fXdSfW + BundleToBundleClearance × (bundles
                            ' − 1) + BayToBayClearance. x2 is the column-1 midpoint shifted by one
                            ' pitch. Example: 2 bundles, fXdSfW 100, clearance 10, bay gap 20 give
                            ' P = 200 + 10 + 20 = 230.
                            x2 = Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) + Dataset.BayToBayClearance + Dataset.OriginOffsetX + (fDfXcLg(1, 1) + fDfXcLg(2, 1)) / 2.0!
                            ' Skips the gap dimension when its two ends are within 2 units, so no
                            ' near-zero dimension is drawn.
                            If Abs(x2 - x1) > 2.0 Then
                                If Dataset.NumberOfBaysPerUnit > 2 Then
                                    sb_FDimensionH(Drawing, Dataset, x1, fYcUnMn, x2, fYcUnMn, fYcUnMn, -2!, 1, 0)
                                Else
                                    sb_FDimensionH(Drawing, Dataset, x1, fYcUnMn, x2, fYcUnMn, fYcUnMn, -2!, 0, 0)
                                End If
                            End If
                        End If
                    Else
                        x1 = Dataset.OriginOffsetX + (fDfXcLg(1, 1) + fDfXcLg(2, 1)) / 2.0!
                        ' Shared-support end: the average of bay 1's column-2 midpoint and bay 2's
                        ' column-1 midpoint (column-1 midpoint plus one pitch P).
                        x2 = (Dataset.OriginOffsetX + (fDfXcLg(1, 2) + fDfXcLg(2, 2)) / 2.0! + Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) + Dataset.BayToBayClearance + Dataset.OriginOffsetX + (fDfXcLg(1, 1) + fDfXcLg(2, 1)) / 2.0!) / 2.0!
                        sb_FDimensionH(Drawing, Dataset, x1, fYcUnMn, x2, fYcUnMn, fYcUnMn, -3!, 1, 0)
                        If Dataset.NumberOfBaysPerUnit > 2 Then
                            x1 = x2
                            ' Moves one full pitch P along from the shared point to the next
                            ' shared point. It is drawn only for three or more bays.
                            x2 = x2 + Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) + Dataset.BayToBayClearance
                            If Dataset.NumberOfBaysPerUnit > 3 Then
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMn, x2, fYcUnMn, fYcUnMn, -2!, 1, 0)
                            Else
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMn, x2, fYcUnMn, fYcUnMn, -2!, 0, 0)
                            End If
                        End If
                    End If
                    ' Starts the inlet chain along the top edge at the column-1 midpoint and runs
                    ' to the first inlet nozzle of the first bundle.
                    x1 = Dataset.OriginOffsetX + (fDfXcLg(1, 1) + fDfXcLg(2, 1)) / 2.0!
                    x2 = Dataset.OriginOffsetX + fDfXcNzI(1)
                    If Dataset.NumberOfBaysPerUnit > 1 Then
                        ' Inlet chain offsets step down by one per dimension: 2+N, 1+N, N, N−1,
                        ' N−2 for N inlet nozzles. The last nozzle dimension therefore always
                        ' lands at offset 3 (N = 3 gives 5, 4, 3).
                        sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 2 + Dataset.NumberOfInletNozzles, 1, 1)
                    Else
                        sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 2 + Dataset.NumberOfInletNozzles, 0, 1)
                    End If
                    .ObjectSelect(OvrPen)
                    ' Centerline at x1, which still holds the column-1 midpoint because the chain
                    ' calls below have not reassigned it yet.
                    .DrawLine(x1, fYcUnMn, x1, fYcUnMx)
                    ' nRed becomes 1 only when inlet and outlet counts match and Dataset(i) equals
                    ' OutletNozzleOffset(i) for every i from 1 to the count. Counts of 0 or above
                    ' 5 match no Case and leave nRed at 0. When it is 1 the label reads "Inlet &
                    ' Outlet Nozzles" and the whole outlet chain is skipped.
                    nRed = 0
                    If Dataset.NumberOfInletNozzles = Dataset.NumberOfOutletNozzles Then
                        Select Case Dataset.NumberOfInletNozzles
                            Case 1
                                If Dataset(1) = Dataset.OutletNozzleOffset(1) Then nRed = 1
                            Case 2
                                If Dataset(1) = Dataset.OutletNozzleOffset(1) And
                                    Dataset(2) = Dataset.OutletNozzleOffset(2) Then nRed = 1
                            Case 3
                                If Dataset(1) = Dataset.OutletNozzleOffset(1) And
                                    Dataset(2) = Dataset.OutletNozzleOffset(2) And
                                    Dataset(3) = Dataset.OutletNozzleOffset(3) Then nRed = 1
                            Case 4
                                If Dataset(1) = Dataset.OutletNozzleOffset(1) And
                                    Dataset(2) = Dataset.OutletNozzleOffset(2) And
                                    Dataset(3) = Dataset.OutletNozzleOffset(3) And
                                    Dataset(4) = Dataset.OutletNozzleOffset(4) Then nRed = 1
                            Case 5
                                If Dataset(1) = Dataset.OutletNozzleOffset(1) And
                                    Dataset(2) = Dataset.OutletNozzleOffset(2) And
                                    Dataset(3) = Dataset.OutletNozzleOffset(3) And
                                    Dataset(4) = Dataset.OutletNozzleOffset(4) And
                                    Dataset(5) = Dataset.OutletNozzleOffset(5) Then nRed = 1
                        End Select
                    End If
                    If .DXF Then
                        .DXFTextHeight = 0.5 * fDlDmUn * 0.6
                        .DXFTextRot = 0.0!
                    Else
                        OldFont = .CharSize(CShort(fDlDmUn * 0.6), 0)
                        .ObjectSelect(OldFont)
                    End If
                    ' The label's height follows the inlet count the same way as the first inlet
                    ' dimension's offset of 2+N, so it sits above the whole stack. Each further
                    ' line is 0.8 × fDlDmUn lower.
                    zt = fYcUnMx + (2.7 + Dataset.NumberOfInletNozzles) * fDlDmUn
                    .WriteText(x1 - 2.7 * fDlDmUn, zt, "Inlet")
                    If nRed = 1 Then
                        zt = zt - 0.8 * fDlDmUn
                        .WriteText(x1 - 2.7 * fDlDmUn, zt, "& Outlet")
                    End If
                    zt = zt - 0.8 * fDlDmUn
                    .WriteText(x1 - 2.7 * fDlDmUn, zt, "Nozzles")

                    ' Each further inlet dimension starts where the previous one ended (x1 = x2)
                    ' and ends at the next nozzle. The chain therefore covers nozzles 1…N without
                    ' gaps.
                    If Dataset.NumberOfInletNozzles >= 2 Then
                        x1 = x2
                        x2 = Dataset.OriginOffsetX + fDfXcNzI(2)
                        If Dataset.NumberOfBaysPerUnit > 1 Then
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 1 + Dataset.NumberOfInletNozzles, 1, 1)
                        Else
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 1 + Dataset.NumberOfInletNozzles, 0, 1)
                        End If
                    End If
                    If Dataset.NumberOfInletNozzles >= 3 Then
                        x1 = x2
                        x2 = Dataset.OriginOffsetX + fDfXcNzI(3)
                        If Dataset.NumberOfBaysPerUnit > 1 Then
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, Dataset.NumberOfInletNozzles, 1, 1)
                        Else
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, Dataset.NumberOfInletNozzles, 0, 1)
                        End If
                    End If
                    If Dataset.NumberOfInletNozzles >= 4 Then
                        x1 = x2
                        x2 = Dataset.OriginOffsetX + fDfXcNzI(4)
                        If Dataset.NumberOfBaysPerUnit > 1 Then
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, -1 + Dataset.NumberOfInletNozzles, 1, 1)
                        Else
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, -1 + Dataset.NumberOfInletNozzles, 0, 1)
                        End If
                    End If
                    If Dataset.NumberOfInletNozzles = 5 Then
                        x1 = x2
                        x2 = Dataset.OriginOffsetX + fDfXcNzI(5)
                        If Dataset.NumberOfBaysPerUnit > 1 Then
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, -2 + Dataset.NumberOfInletNozzles, 1, 1)
                        Else
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, -2 + Dataset.NumberOfInletNozzles, 0, 1)
                        End If
                    End If

                    ' With several bundles per bay, one more dimension at offset 2 (just below the
                    ' last nozzle dimension at 3) runs from the last inlet nozzle to the first
                    ' inlet nozzle of the second bundle, one fXdSfW + BundleToBundleClearance
                    ' further along.
                    If Dataset.NumberOfBundlesPerBay > 1 Then
                        x1 = x2
                        x2 = Dataset.OriginOffsetX + fXdSfW + Dataset.BundleToBundleClearance + fDfXcNzI(1)
                        If Dataset.NumberOfBaysPerUnit > 1 Or Dataset.NumberOfBundlesPerBay > 2 Then
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 2, 1, 1)
                        Else
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 2, 0, 1)
                        End If
                    End If

                    ' The outlet chain is measured in the last bay and last bundle. It is drawn
                    ' only when the outlet nozzles were not already covered by the combined inlet
                    ' label.
                    If nRed = 0 Then
                        If Dataset.NumberOfBaysPerUnit >= 2 Then
                            ' xc is the origin of the last bay: P × (bays − 1) + origin. Example:
                            ' 3 bays with P = 230 and origin 0 give xc = 460.
                            xc = (Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) + Dataset.BayToBayClearance) * (Dataset.NumberOfBaysPerUnit - 1) + Dataset.OriginOffsetX
                        Else
                            xc = Dataset.OriginOffsetX
                        End If
                        If Dataset.NumberOfOutletNozzles > 0 Then
                            ' The last bundle starts (bundles − 1) × (fXdSfW +
                            ' BundleToBundleClearance) after xc. x1 is the highest-numbered outlet
                            ' nozzle there. With no outlet nozzles x1 keeps its earlier value.
                            x1 = xc + (Dataset.NumberOfBundlesPerBay - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + fDfXcNzO(Dataset.NumberOfOutletNozzles)
                        End If
                        ' x2 is the last bay's column-2 midpoint. The first outlet dimension spans
                        ' from the last outlet nozzle to that point, which also gets a centerline.
                        x2 = xc + (fDfXcLg(1, 2) + fDfXcLg(2, 2)) / 2.0!
                        If Dataset.NumberOfBaysPerUnit > 1 Then
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 1.8!, 1, 1)
                        Else
                            sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 1.8!, 0, 1)
                        End If
                        .ObjectSelect(OvrPen)
                        .DrawLine(x2, fYcUnMn, x2, fYcUnMx)

                        ' The outlet chain walks toward lower nozzle numbers (N, N−1, … 1),
                        ' shifting the old x1 into x2 each step. Offsets rise by one: 1.8, 2.8,
                        ' 3.8, 4.8, 5.8.
                        If Dataset.NumberOfOutletNozzles >= 2 Then
                            x2 = x1
                            x1 = xc + (Dataset.NumberOfBundlesPerBay - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + fDfXcNzO(Dataset.NumberOfOutletNozzles - 1)
                            If Dataset.NumberOfBaysPerUnit > 1 Then
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 2.8!, 1, 1)
                            Else
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 2.8!, 0, 1)
                            End If
                        End If
                        If Dataset.NumberOfOutletNozzles >= 3 Then
                            x2 = x1
                            x1 = xc + (Dataset.NumberOfBundlesPerBay - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + fDfXcNzO(Dataset.NumberOfOutletNozzles - 2)
                            If Dataset.NumberOfBaysPerUnit > 1 Then
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 3.8!, 1, 1)
                            Else
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 3.8!, 0, 1)
                            End If
                        End If
                        If Dataset.NumberOfOutletNozzles >= 4 Then
                            x2 = x1
                            x1 = xc + (Dataset.NumberOfBundlesPerBay - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + fDfXcNzO(Dataset.NumberOfOutletNozzles - 3)
                            If Dataset.NumberOfBaysPerUnit > 1 Then
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 4.8!, 1, 1)
                            Else
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 4.8!, 0, 1)
                            End If
                        End If
                        If Dataset.NumberOfOutletNozzles = 5 Then
                            x2 = x1
                            x1 = xc + (Dataset.NumberOfBundlesPerBay - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + fDfXcNzO(1)
                            If Dataset.NumberOfBaysPerUnit > 1 Then
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 5.8!, 1, 1)
                            Else
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 5.8!, 0, 1)
                            End If
                        End If

                        ' Final bundle dimension from nozzle N of the second-to-last bundle to
                        ' nozzle 1 of the last bundle, which x1 holds after the chain. Its offset
                        ' of 1.8+N is one above the last chain dimension (N = 3 gives 4.8).
                        If Dataset.NumberOfBundlesPerBay >= 2 Then
                            x2 = x1
                            x1 = xc + (Dataset.NumberOfBundlesPerBay - 2) * (fXdSfW + Dataset.BundleToBundleClearance) + fDfXcNzO(Dataset.NumberOfOutletNozzles)
                            If Dataset.NumberOfBaysPerUnit > 1 Or Dataset.NumberOfBundlesPerBay > 2 Then
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 1.8 + Dataset.NumberOfOutletNozzles, 1, 1)
                            Else
                                sb_FDimensionH(Drawing, Dataset, x1, fYcUnMx, x2, fYcUnMx, fYcUnMx, 1.8 + Dataset.NumberOfOutletNozzles, 0, 1)
                            End If
                        End If

                        If Not .DXF Then .ObjectSelect(OldFont)

                        ' Moves the label past the number on the last dimension, allowing 0.33 ×
                        ' fDlDmUn per digit plus one. Example: span 125.4 → CShort 125 → 3 digits
                        ' → shift of 1.99 × fDlDmUn.
                        x2 = x2 + fDlDmUn * (0.33 * Len(CStr(CShort(x2 - x1))) + 1)
                        ' Same condition as the ninth argument of the bundle dimension above; when
                        ' it holds, the labels move another 1.6 × fDlDmUn outward.
                        If Dataset.NumberOfBaysPerUnit > 1 Or Dataset.NumberOfBundlesPerBay > 2 Then
                            .WriteText(x2 + 1.6 * fDlDmUn, fYcUnMx + (3 + Dataset.NumberOfOutletNozzles) * fDlDmUn, "Outlet")
                            .WriteText(x2 + 1.6 * fDlDmUn, fYcUnMx + (2.2 + Dataset.NumberOfOutletNozzles) * fDlDmUn, "Nozzles")
                        Else
                            .WriteText(x2, fYcUnMx + (3 + Dataset.NumberOfOutletNozzles) * fDlDmUn, "Outlet")
                            .WriteText(x2, fYcUnMx + (2.2 + Dataset.NumberOfOutletNozzles) * fDlDmUn, "Nozzles")
                        End If
                    End If

                    If Not .DXF Then .ObjectDelete(OldFont)

                Case "uXZ"
                    x1 = Dataset.OriginOffsetX
                    ' Overall width: P × bays − BayToBayClearance + origin, so no gap is counted
                    ' after the last bay. Example: P = 230, 2 bays, gap 20 → 440 from the origin.
                    x2 = (Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) + Dataset.BayToBayClearance) * Dataset.NumberOfBaysPerUnit - Dataset.BayToBayClearance + Dataset.OriginOffsetX
                    ' The reference height comes from fDfZcSf(7) when fAnSf is negative and from
                    ' fDfZcSf(3) otherwise, both above fZcSf1.
                    If fAnSf < 0! Then
                        zt = fDfZcSf(7) + fZcSf1
                    Else
                        zt = fDfZcSf(3) + fZcSf1
                    End If
                    Call sb_FDimensionH(Drawing, Dataset, x1, zt, x2, zt, fZcUnMx, 3!, 0, 99)
                    ' For several bays an inner dimension at offset 2 gives the width of one bay
                    ' without its gap, below the overall one at 3.
                    If Dataset.NumberOfBaysPerUnit > 1 Then
                        x1 = Dataset.OriginOffsetX
                        x2 = Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) + Dataset.OriginOffsetX
                        Call sb_FDimensionH(Drawing, Dataset, x1, zt, x2, zt, fZcUnMx, 2!, 1, 0)
                    End If
                    Call sb_FDimensionV(Drawing, Dataset, fXcUnMn, fZcUnMn, fXcUnMn, fZcUnMx, fXcUnMn, -2!, 0)
                    ' Writes the module-level fXcSf1 as the origin of the last bay, P × (bays − 1)
                    ' + origin. The fan leader below is placed from this value.
                    fXcSf1 = Dataset.OriginOffsetX + (Dataset.NumberOfBaysPerUnit - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                    ' The leader runs from the left edge of fan 1 (centre minus half diameter) to
                    ' 4 × fDlDmUn past fXcUnMx. Its height is that of the last fan in the bay, so
                    ' zt and z1 are equal and the line is horizontal.
                    x1 = fXcSf1 + fDfXcFa(1) - Dataset.FanDiameter / 2.0!
                    x2 = fXcUnMx + 4.0! * fDlDmUn
                    zt = fZcSf1 + fDfZcFa(Dataset.NumberOfFansPerBay)
                    z1 = fZcSf1 + fDfZcFa(Dataset.NumberOfFansPerBay)
                    .ObjectSelect(hdcPen1)
                    .DrawLine(x1, zt, x2, z1)
                    ' Arrow codes 2 and 0 are placed one diameter apart at the two fan edges, the
                    ' same pair used for the tube-length dimension.
                    Call sb_FArrow(Drawing, 2, x1, zt, 0.0!)
                    Call sb_FArrow(Drawing, 0, x1 + Dataset.FanDiameter, zt, 0.0!)
                    ' The default units print a rounded integer of Fact × diameter / fRt.
                    ' OutputUnits 2 also divides by 25.4 and keeps one decimal. Example: diameter
                    ' 3048, Fact 1, fRt 1 → 30480 / 25.4 = 1200 → "120".
                    If Dataset.OutputUnits <> 2 Then
                        sTxt = CType(Int(Fact * Dataset.FanDiameter / fRt + 0.5), String)
                    Else
                        sTxt = CType(Int(Fact * 10! * Dataset.FanDiameter / (fRt * 25.4) + 0.5) / 10.0, String)
                    End If
                    If .DXF Then
                        .DXFTextHeight = 0.5 * fDlDmUn * 0.6
                        .DXFTextRot = 0.0!
                    Else
                        OldFont = .CharSize(CShort(fDlDmUn * 0.6), 0)
                        .ObjectSelect(OldFont)
                    End If
                    .WriteText(x2 - 3.0! * fDlDmUn, z1 + 0.7 * fDlDmUn, sTxt)
                    .WriteText(x2 - 3.0! * fDlDmUn, z1 - 0.1 * fDlDmUn, "fan dia (Typ)")
                    If Not .DXF Then .ObjectDelete(OldFont)

                Case "uZY"
                    ' Midpoints of fDfZcLg entries 2 and 4 in columns 2 and 4 give the first and
                    ' last support positions along Z.
                    z1 = fZcSf1 + (fDfZcLg(2, 2) + fDfZcLg(4, 2)) / 2.0!
                    z2 = fZcSf1 + (fDfZcLg(2, 4) + fDfZcLg(4, 4)) / 2.0!
                    If Dataset.NumberOfSupportLegs = 2 Then
                        Call sb_FDimensionH(Drawing, Dataset, z1, fYcUnMn, z2, fYcUnMn, fYcUnMn, -2!, 0, 0)
                    Else
                        ' With more than two legs only one spacing is dimensioned, assuming even
                        ' spacing. Example: 3 legs spanning 6000 → z2 = z1 + 3000.
                        z2 = z1 + (z2 - z1) / (Dataset.NumberOfSupportLegs - 1)
                        Call sb_FDimensionH(Drawing, Dataset, z1, fYcUnMn, z2, fYcUnMn, fYcUnMn, -2!, 1, 0)
                    End If
                    ' Height from grade (fYcUnMn) at the first leg up to the walkway. When both
                    ' walkway flags are set, the under-fan walkway is used.
                    If Dataset.DrawWalkwaysBetweenBays Or Dataset.DrawWalkwaysUnderFans Then
                        z1 = fZcSf1 + fDfZcLg(2, 2)
                        y1 = fYcUnMn
                        If Dataset.DrawWalkwaysUnderFans Then
                            z2 = fZcSf1 + fDfZcWwFa(2)
                            y2 = fYcSf1 + fDfYcWwFa(2)
                        Else
                            z2 = fZcSf1 + fDfZcWwBy(2)
                            y2 = fYcSf1 + fDfYcWwBy(2)
                        End If
                        Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -2!, 1)
                    End If
                    ' For FanType 1 the fan-ring point (fan 1 position minus fRrFe(1)) is measured
                    ' from the walkway if one is drawn, otherwise from grade. Both cases use
                    ' offset −2 on the fZcUnMn side.
                    If Dataset.FanType = 1 Then
                        If Dataset.DrawWalkwaysBetweenBays Or Dataset.DrawWalkwaysUnderFans Then
                            If Dataset.DrawWalkwaysUnderFans Then
                                z1 = fZcSf1 + fDfZcWwFa(2)
                                y1 = fYcSf1 + fDfYcWwFa(2)
                            Else
                                z1 = fZcSf1 + fDfZcWwBy(2)
                                y1 = fYcSf1 + fDfYcWwBy(2)
                            End If
                            z2 = fZcSf1 + fDfZcFa(1) - fRrFe(1)
                            y2 = fYcSf1 + fDfYcFe(1)
                            Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -2!, 0)
                        Else
                            z1 = fZcSf1 + fDfZcLg(2, 2)
                            y1 = fYcUnMn
                            z2 = fZcSf1 + fDfZcFa(1) - fRrFe(1)
                            y2 = fYcSf1 + fDfYcFe(1)
                            Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -2!, 0)
                        End If
                    End If
                    ' Header walkways get two heights: inlet side on the fZcUnMn side at −3,
                    ' outlet side from the last leg on the fZcUnMx side at 2.
                    If Dataset.DrawHeaderWalkways Then
                        z1 = fZcSf1 + fDfZcLg(2, 2)
                        y1 = fYcUnMn
                        z2 = fZcSf1 + fDfZcWwHdI(2)
                        y2 = fYcSf1 + fDfYcWwHdI(2)
                        Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -3!, 1)
                        z1 = fZcSf1 + fDfZcLg(4, 4)
                        y1 = fYcUnMn
                        z2 = fZcSf1 + fDfZcWwHdO(4)
                        y2 = fYcSf1 + fDfYcWwHdO(4)
                        Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMx, 2!, 1)
                    End If
                    z1 = fZcSf1 + fDfZcLg(2, 2)
                    y1 = fYcUnMn
                    ' Measures to the near edge of inlet nozzle 3, its position less half the
                    ' flange diameter.
                    z2 = fZcSf1 + fDfZcNzI(3) - Dataset.InletNozzleFlangeDiameter / 2.0!
                    y2 = fYcSf1 + fDfYcNzI(3)
                    If Dataset.FanType = 2 Then
                        Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -6!, 1)
                    Else
                        Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -5!, 1)
                    End If
                    ' Odd-pass layouts measure the outlet from the far leg to the nozzle's far
                    ' flange edge on the fZcUnMx side. Standard layouts measure from the near leg
                    ' to the near flange edge at −4.
                    If Dataset.OddPasses Then ' Odd Pass Drawing
                        z1 = fZcSf1 + fDfZcLg(4, 4)
                        y1 = fYcUnMn
                        z2 = fZcSf1 + fDfZcNzO(3) + Dataset.OutletNozzleFlangeDiameter / 2.0!
                        y2 = fYcSf1 + fDfYcNzO(3)
                        Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMx, 3.0!, 1)
                    Else ' Standard Drawing
                        z1 = fZcSf1 + fDfZcLg(2, 2)
                        y1 = fYcUnMn
                        z2 = fZcSf1 + fDfZcNzO(3) - Dataset.OutletNozzleFlangeDiameter / 2.0!
                        y2 = fYcSf1 + fDfYcNzO(3)
                        Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -4!, 1)
                    End If
                    ' FanType 2 adds a height from the last leg to the last fan plus fRrFe(4) on
                    ' the max side. It also adds a height to fDfZcSf(2), taken from the walkway if
                    ' drawn, otherwise from grade.
                    If Dataset.FanType = 2 Then
                        z1 = fZcSf1 + fDfZcLg(4, 4)
                        y1 = fYcUnMn
                        z2 = fZcSf1 + fDfZcFa(Dataset.NumberOfFansPerBay) + fRrFe(4)
                        y2 = fYcSf1 + fDfYcFe(4)
                        Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMx, 5!, 1)
                        If Dataset.DrawWalkwaysBetweenBays Or Dataset.DrawWalkwaysUnderFans Then
                            If Dataset.DrawWalkwaysUnderFans Then
                                z1 = fZcSf1 + fDfZcWwFa(2)
                                y1 = fYcSf1 + fDfYcWwFa(2)
                            Else
                                z1 = fZcSf1 + fDfZcWwBy(2)
                                y1 = fYcSf1 + fDfYcWwBy(2)
                            End If
                            z2 = fZcSf1 + fDfZcSf(2)
                            y2 = fYcSf1 + fDfYcSf(2)
                            Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -5!, 1)
                            ' A second height to fDfZcSf(4) on the max side is drawn only when
                            ' fAnSf is non-zero.
                            If fAnSf <> 0! Then
                                If Dataset.DrawWalkwaysUnderFans Then
                                    z1 = fZcSf1 + fDfZcWwFa(4)
                                    y1 = fYcSf1 + fDfYcWwFa(4)
                                Else
                                    z1 = fZcSf1 + fDfZcWwBy(4)
                                    y1 = fYcSf1 + fDfYcWwBy(4)
                                End If
                                z2 = fZcSf1 + fDfZcSf(4)
                                y2 = fYcSf1 + fDfYcSf(4)
                                Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMx, 4!, 1)
                            End If
                        Else
                            z1 = fZcSf1 + fDfZcLg(2, 2)
                            y1 = fYcUnMn
                            z2 = fZcSf1 + fDfZcSf(2)
                            y2 = fYcSf1 + fDfYcSf(2)
                            Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMn, -5!, 1)
                            If fAnSf <> 0 Then
                                z1 = fZcSf1 + fDfZcLg(4, 4)
                                y1 = fYcUnMn
                                z2 = fZcSf1 + fDfZcSf(4)
                                y2 = fYcSf1 + fDfYcSf(4)
                                Call sb_FDimensionV(Drawing, Dataset, z1, y1, z2, y2, fZcUnMx, 4!, 1)
                            End If
                        End If
                    End If
                    ' Top dimension from inlet nozzle 3 to the centre between the first legs, with
                    ' a centerline through that centre.
                    z1 = fZcSf1 + fDfZcNzI(3)
                    y1 = fYcSf1 + fDfYcNzI(3)
                    z2 = fZcSf1 + (fDfZcLg(2, 2) + fDfZcLg(4, 2)) / 2.0!
                    y2 = fYcUnMx
                    Call sb_FDimensionH(Drawing, Dataset, z1, y1, z2, y2, fYcUnMx, 3.0!, 0, 0)
                    .ObjectSelect(OvrPen)
                    .DrawLine(z2, fYcUnMn, z2, fYcUnMx)
                    If Dataset.OddPasses Then ' Odd Pass Drawing
                        z1 = fZcSf1 + (fDfZcLg(2, 4) + fDfZcLg(4, 4)) / 2.0!
                        y1 = fYcUnMx
                        z2 = fZcSf1 + fDfZcNzO(3)
                        y2 = fYcSf1 + fDfYcSf(8)
                        Call sb_FDimensionH(Drawing, Dataset, z1, y1, z2, y2, fYcUnMx, 3.0!, 0, 0)
                        .ObjectSelect(OvrPen)
                        .DrawLine(z1, fYcUnMn, z1, fYcUnMx)
                    Else
                        ' In standard layouts the outlet-to-centre dimension is drawn one level
                        ' higher (4) only when the outlet and inlet Z positions differ after
                        ' truncation. Otherwise it would repeat the inlet one.
                        If Int(fDfZcNzO(3)) <> Int(fDfZcNzI(3)) Then ' Standard Drawing
                            z1 = fZcSf1 + fDfZcNzO(3)
                            y1 = fYcSf1 + fDfYcNzI(3)
                            z2 = fZcSf1 + (fDfZcLg(2, 2) + fDfZcLg(4, 2)) / 2.0!
                            y2 = fYcUnMx
                            Call sb_FDimensionH(Drawing, Dataset, z1, y1, z2, y2, fYcUnMx, 4.0!, 0, 0)
                        End If
                    End If

                    .ObjectSelect(hdcPen1)
                    ' Extension lines are perpendicular to the bundle: the direction (−sin, cos)
                    ' of fAnTu1 is normal to the bundle direction (cos, sin). They start 0.25 ×
                    ' fDlDmUn off bundle points 6 and 8.
                    z1 = fZcSf1 + fDfZcBn(6) - 0.25 * fDlDmUn * Sin(fAnTu1)
                    y1 = fYcSf1 + fDfYcBn(6) + 0.25 * fDlDmUn * Cos(fAnTu1)
                    ' ym is the vertical gap from fYcUnMx down to bundle point 6 (slope ≤ 0) or
                    ' point 8 (slope > 0). Both extension lines use the same length, so the
                    ' dimension line between them stays parallel to the bundle.
                    If fAnTu1 <= 0! Then
                        ym = fYcUnMx - fYcSf1 - fDfYcBn(6)
                    Else
                        ym = fYcUnMx - fYcSf1 - fDfYcBn(8)
                    End If
                    z2 = fZcSf1 + fDfZcBn(6) - (ym + 2.25 * fDlDmUn) * Sin(fAnTu1)
                    y2 = fYcSf1 + fDfYcBn(6) + (ym + 2.25 * fDlDmUn) * Cos(fAnTu1)
                    .DrawLine(z1, y1, z2, y2)
                    z1 = fZcSf1 + fDfZcBn(8) - 0.25 * fDlDmUn * Sin(fAnTu1)
                    y1 = fYcSf1 + fDfYcBn(8) + 0.25 * fDlDmUn * Cos(fAnTu1)
                    z2 = fZcSf1 + fDfZcBn(8) - (ym + 2.25 * fDlDmUn) * Sin(fAnTu1)
                    y2 = fYcSf1 + fDfYcBn(8) + (ym + 2.25 * fDlDmUn) * Cos(fAnTu1)
                    .DrawLine(z1, y1, z2, y2)
                    ' The dimension line sits 2.0 × fDlDmUn along the extension lines, 0.25 short
                    ' of their outer ends at 2.25.
                    z1 = fZcSf1 + fDfZcBn(6) - (ym + 2.0 * fDlDmUn) * Sin(fAnTu1)
                    y1 = fYcSf1 + fDfYcBn(6) + (ym + 2.0 * fDlDmUn) * Cos(fAnTu1)
                    z2 = fZcSf1 + fDfZcBn(8) - (ym + 2.0 * fDlDmUn) * Sin(fAnTu1)
                    y2 = fYcSf1 + fDfYcBn(8) + (ym + 2.0 * fDlDmUn) * Cos(fAnTu1)
                    ' Text is rotated to the bundle angle in degrees, as DXFTextRot for DXF or as
                    ' the rotation of a new font for other output.
                    If .DXF Then
                        .DXFTextHeight = 0.5 * fDlDmUn * 0.6
                        .DXFTextRot = fAnTu1 * 180.0! / PI
                    Else
                        Font100 = .CharSize(CShort(fDlDmUn * 0.6), CShort(fAnTu1 * 180.0! / PI))
                        .ObjectSelect(Font100)
                    End If
                    ' Slope in tenths of a degree, then divided by 10. Example: 0.0349 rad gives
                    ' about 20 + 0.5, so 2.0 deg.
                    sTxt = "Bundle slope = " + CType(Int(1800.0! * fAnTu1 / PI + 0.5) / 10.0, String) + " deg"
                    ' Checks whether the slope text fits between the ends, using 0.33 × fDlDmUn
                    ' per character plus one. Example: "Bundle slope = 2 deg" has 20 characters
                    ' and needs 6.93 × fDlDmUn of line length.
                    If 0.33 * fDlDmUn * (Len(sTxt) + 1) < Sqrt((z2 - z1) ^ 2 + (y2 - y1) ^ 2) Then
                        .DrawLine(z1, y1, z2, y2)
                        Call sb_FArrow(Drawing, 2, z1, y1, fAnTu1)
                        Call sb_FArrow(Drawing, 0, z2, y2, fAnTu1)
                        If Dataset.OutputUnits <> 2 Then
                            sTxt = "Tube length " + CType(Int(Fact * Dataset.TubeLength / fRt + 0.5), String)
                        Else
                            sTxt = "Tube length " +
                                CType(Int(Fact * 10! * Dataset.TubeLength / (fRt * 25.4) + 0.5) / 10.0, String)
                        End If
                        ' Centres the text on the midpoint, backing off half its estimated width
                        ' (0.17 per character) along the line and 0.8 × fDlDmUn to the upper side.
                        ' The slope text below uses 0.15 per character and sits 0.2 on the other
                        ' side.
                        xt = (z1 + z2) / 2.0 - 0.17 * fDlDmUn * Len(sTxt) * Cos(fAnTu1) - 0.8 *
                             fDlDmUn * Sin(fAnTu1)
                        yt = (y1 + y2) / 2.0 - 0.17 * fDlDmUn * Len(sTxt) * Sin(fAnTu1) + 0.8 *
                             fDlDmUn * Cos(fAnTu1)
                        .WriteText(xt, yt, sTxt)
                        sTxt = "Bundle slope = " + CType(Int(1800.0! * fAnTu1 / PI + 0.5) / 10.0, String) + " deg"
                        xt = (z1 + z2) / 2.0 - 0.15 * fDlDmUn * Len(sTxt) * Cos(fAnTu1) + 0.2 *
                             fDlDmUn * Sin(fAnTu1)
                        yt = (y1 + y2) / 2.0 - 0.15 * fDlDmUn * Len(sTxt) * Sin(fAnTu1) - 0.2 *
                             fDlDmUn * Cos(fAnTu1)
                        .WriteText(xt, yt, sTxt)
                    Else
                        ' When the text does not fit, short lines are extended outward past both
                        ' ends with the arrow codes swapped. The text is written beyond z2, on a
                        ' run long enough for the slope text.
                        .DrawLine(z1 - fDlDmUn * Cos(fAnTu1), y1 - fDlDmUn * Sin(fAnTu1), z1, y1)
                        .DrawLine(z2, y2, z2 + fDlDmUn * (0.5 + 0.3 * Len(sTxt)) * Cos(fAnTu1),
                                  y2 + fDlDmUn * (0.5 + 0.3 * Len(sTxt)) * Sin(fAnTu1))
                        Call sb_FArrow(Drawing, 0, z1, y1, fAnTu1)
                        Call sb_FArrow(Drawing, 2, z2, y2, fAnTu1)
                        If Dataset.OutputUnits <> 2 Then
                            sTxt = "Tube length " + CType(Int(Fact * Dataset.TubeLength / fRt + 0.5), String)
                        Else
                            sTxt = "Tube length " +
                                CType(Int(Fact * 10! * Dataset.TubeLength / (fRt * 25.4) + 0.5) / 10.0, String)
                        End If
                        xt = z2 + 0.5 * fDlDmUn * Cos(fAnTu1)
                        yt = y2 + 0.8 * fDlDmUn * Cos(fAnTu1)
                        .WriteText(xt, yt, sTxt)
                        sTxt = "Bundle slope = " + CType(Int(1800.0! * fAnTu1 / PI + 0.5) / 10.0, String) + " deg"
                        xt = z2 + 0.5 * fDlDmUn * Cos(fAnTu1)
                        yt = y2 - 0.2 * fDlDmUn * Cos(fAnTu1)
                        .WriteText(xt, yt, sTxt)
                    End If
                    ' Only the non-DXF path created Font100, so only that path deletes it.
                    If Not .DXF Then .ObjectDelete(Font100)

            End Select
            ' Deletes the dash-dot pen created before the view switch, on every view code
            ' including those that draw nothing.
            .ObjectDelete(OvrPen)
        End With
    End Sub
#End Region
End Module
