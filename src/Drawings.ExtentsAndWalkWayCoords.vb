' Computes drawing geometry for a unit of bays and bundles, working only through module-level
' fields shared with the rest of Drawings. sb_IWalkWays fills corner coordinates for header,
' between-bay and fan walkways, with railing post counts and spacings. sb_IMinMax folds the
' bundle, header, nozzle, plenum, fan ring, motor, leg and header walkway coordinates into minimum
' and maximum extents in X, Y and Z. Both read arrays such as fDfYcSf, fDfZcFa and fDfYcHdI that
' they do not set, so those must be filled first. sb_IMinMax also reads fDfXcWwHdI, fDfYcWwHdI and
' related arrays, so sb_IWalkWays must run before it whenever header walkways are drawn.
Imports AspenTech.EDR.Drawing
Imports ATVDrawUtils
Imports AspenTech.EDR.Infrastructure

Partial Module Drawings
#Region "Variables"

#End Region
#Region "Internal Subroutines"
#Region "sbIMinMax - Calculate Min and Max coordinates of the items to draw"
    ''' <summary>
    ''' Each extent pair starts at zero or at the origin, then widens whenever a candidate point
    ''' falls outside it. The X range comes from bay and bundle sizes, not from point arrays. Points
    ''' are compared in local coordinates and shifted by the dataset offsets only at the end, so
    ''' every comparison uses one frame.
    ''' </summary>
    Private Sub sb_IMinMax(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset)
        'Input values
        Dim fXc As Single
        Dim fYc As Single
        Dim fZc As Single
        Dim i As Int16

        'Calculates min and max coordinate values of all items
        If iSwBn = 0 Then
            fXcUnMn = 0.0#
            ' When iSwBn is 0 the X range spans every bay of the unit. For example, with 2 bays, 2
            ' bundles per bay, fXdSfW 1000, bundle clearance 50 and bay clearance 200: each bay is
            ' 2*(1000+50)-50 = 2050 wide, and 2*(2050+200)-200 = 4300. The trailing clearance is
            ' subtracted at both levels so no gap follows the last bundle or bay.
            fXcUnMx = Dataset.NumberOfBaysPerUnit * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance) - Dataset.BayToBayClearance
            If Dataset.DrawHeaderWalkways Then
                ' Header walkways reach half a bay gap past each end, so they can widen the X
                ' range beyond the bundles.
                If (fDfXcWwHdI(1) < fXcUnMn) Then
                    fXcUnMn = fDfXcWwHdI(1)
                End If
                If (fDfXcWwHdI(2) > fXcUnMx) Then
                    fXcUnMx = fDfXcWwHdI(2)
                End If
            End If
            fXcUnMn = fXcUnMn + Dataset.OriginOffsetX
            fXcUnMx = fXcUnMx + Dataset.OriginOffsetX
        Else
            ' In the other case the X range covers only a single width fXdSfW from the origin, and
            ' walkways are not considered.
            fXcUnMn = Dataset.OriginOffsetX
            fXcUnMx = Dataset.OriginOffsetX + fXdSfW
        End If
        ' Starting Y and Z at zero keeps the local origin inside the extents even when every point
        ' lies on one side of it.
        fYcUnMn = 0.0#
        fYcUnMx = 0.0#
        fZcUnMn = 0.0#
        fZcUnMx = 0.0#
        ' The loop takes the eight points in each of the fDfYcSf, fDfZcSf, inlet header and outlet
        ' header arrays.
        For i = 1 To 8
            fYc = fDfYcSf(i)
            If (fYc < fYcUnMn) Then
                fYcUnMn = fYc
            End If
            If (fYc > fYcUnMx) Then
                fYcUnMx = fYc
            End If
            fZc = fDfZcSf(i)
            If (fZc < fZcUnMn) Then
                fZcUnMn = fZc
            End If
            If (fZc > fZcUnMx) Then
                fZcUnMx = fZc
            End If

            fYc = fDfYcHdI(i)
            If (fYc < fYcUnMn) Then
                fYcUnMn = fYc
            End If
            If (fYc > fYcUnMx) Then
                fYcUnMx = fYc
            End If
            fYc = fDfYcHdO(i)
            If (fYc < fYcUnMn) Then
                fYcUnMn = fYc
            End If
            If (fYc > fYcUnMx) Then
                fYcUnMx = fYc
            End If
            fZc = fDfZcHdI(i)
            If (fZc < fZcUnMn) Then
                fZcUnMn = fZc
            End If
            If (fZc > fZcUnMx) Then
                fZcUnMx = fZc
            End If
            fZc = fDfZcHdO(i)
            If (fZc < fZcUnMn) Then
                fZcUnMn = fZc
            End If
            If (fZc > fZcUnMx) Then
                fZcUnMx = fZc
            End If
        Next i
        ' Each nozzle adds the two edges of its flange around point 3, spread by half the flange
        ' diameter and split between Y and Z by the angle fAnSf in radians. With diameter 300 and
        ' fAnSf 0, Y stays at the centre and Z spans the centre plus or minus 150.
        fYc = fDfYcNzI(3) - (Dataset.InletNozzleFlangeDiameter / 2 * Math.Sin(fAnSf))
        If (fYc < fYcUnMn) Then
            fYcUnMn = fYc
        End If
        If (fYc > fYcUnMx) Then
            fYcUnMx = fYc
        End If
        fYc = fDfYcNzI(3) + (Dataset.InletNozzleFlangeDiameter / 2 * Math.Sin(fAnSf))
        If (fYc < fYcUnMn) Then
            fYcUnMn = fYc
        End If
        If (fYc > fYcUnMx) Then
            fYcUnMx = fYc
        End If
        fZc = fDfZcNzI(3) - (Dataset.InletNozzleFlangeDiameter / 2 * Math.Cos(fAnSf))
        If (fZc < fZcUnMn) Then
            fZcUnMn = fZc
        End If
        If (fZc > fZcUnMx) Then
            fZcUnMx = fZc
        End If
        fZc = fDfZcNzI(3) + (Dataset.InletNozzleFlangeDiameter / 2 * Math.Cos(fAnSf))
        If (fZc < fZcUnMn) Then
            fZcUnMn = fZc
        End If
        If (fZc > fZcUnMx) Then
            fZcUnMx = fZc
        End If
        fYc = fDfYcNzO(3) - (Dataset.OutletNozzleFlangeDiameter / 2 * Math.Sin(fAnSf))
        If (fYc < fYcUnMn) Then
            fYcUnMn = fYc
        End If
        If (fYc > fYcUnMx) Then
            fYcUnMx = fYc
        End If
        fYc = fDfYcNzO(3) + (Dataset.OutletNozzleFlangeDiameter / 2 * Math.Sin(fAnSf))
        If (fYc < fYcUnMn) Then
            fYcUnMn = fYc
        End If
        If (fYc > fYcUnMx) Then
            fYcUnMx = fYc
        End If
        fZc = fDfZcNzO(3) - (Dataset.OutletNozzleFlangeDiameter / 2 * Math.Cos(fAnSf))
        If (fZc < fZcUnMn) Then
            fZcUnMn = fZc
        End If
        If (fZc > fZcUnMx) Then
            fZcUnMx = fZc
        End If
        fZc = fDfZcNzO(3) + (Dataset.OutletNozzleFlangeDiameter / 2 * Math.Cos(fAnSf))
        If (fZc < fZcUnMn) Then
            fZcUnMn = fZc
        End If
        If (fZc > fZcUnMx) Then
            fZcUnMx = fZc
        End If
        ' Plenum, fan ring, motor, leg and header walkway points are only counted when iSwBn is 0.
        ' Only points 1 and 5 of fDfYcPn and points 1 and 4 of fDfYcFe are compared.
        If iSwBn = 0 Then  'single bay drawing
            If (fDfYcPn(1) < fYcUnMn) Then
                fYcUnMn = fDfYcPn(1)
            End If
            If (fDfYcPn(5) > fYcUnMx) Then
                fYcUnMx = fDfYcPn(5)
            End If
            If (fDfYcFe(1) < fYcUnMn) Then
                fYcUnMn = fDfYcFe(1)
            End If
            If (fDfYcFe(4) > fYcUnMx) Then
                fYcUnMx = fDfYcFe(4)
            End If
            ' Motor height matters only for this fan type with the motor above the fans. For the
            ' Back orientation the coordinate is treated as a centre, so half the motor diameter
            ' is added. Only the first motor's coordinates are used.
            If Dataset.FanType = ACFanType.A31IndraftWOPlenum Then
                If Not Dataset.MotorBelowFans Then
                    If Dataset.FanMotorOrientation = EDRFanMotorOrientation.Side Then
                        If (fDfYcFm(1, 1) > fYcUnMx) Then
                            fYcUnMx = fDfYcFm(1, 1)
                        End If
                    ElseIf Dataset.FanMotorOrientation = EDRFanMotorOrientation.Back Then
                        If fDfYcFm(1, 2) + (Dataset.FanMotorDiameter / 2) > fYcUnMx Then
                            fYcUnMx = fDfYcFm(1, 2) + (Dataset.FanMotorDiameter / 2)
                        End If
                    Else
                        If (fDfYcFm(1, 3) > fYcUnMx) Then
                            fYcUnMx = fDfYcFm(1, 3)
                        End If
                    End If
                End If
            End If
            ' Only the low point of the first leg can lower the minimum; legs never raise the
            ' maximum.
            If (fDfYcLg(1, 1) < fYcUnMn) Then
                fYcUnMn = fDfYcLg(1, 1)
            End If
            ' The railing stands on the walkway floor, so the floor plus RailingHeight can raise
            ' the Y maximum. In Z only the outer corners are checked: inlet corner 1 lies
            ' HeaderWalkwayWidth beyond corner 3, and outlet corner 4 lies that far beyond corner
            ' 1.
            If Dataset.DrawHeaderWalkways Then
                If fDfYcWwHdI(1) < fYcUnMn Then
                    fYcUnMn = fDfYcWwHdI(1)
                End If
                If fDfYcWwHdI(1) + Dataset.RailingHeight > fYcUnMx Then
                    fYcUnMx = fDfYcWwHdI(1) + Dataset.RailingHeight
                End If
                If fDfYcWwHdO(1) < fYcUnMn Then
                    fYcUnMn = fDfYcWwHdO(1)
                End If
                If fDfYcWwHdO(1) + Dataset.RailingHeight > fYcUnMx Then
                    fYcUnMx = fDfYcWwHdO(1) + Dataset.RailingHeight
                End If
                If fDfZcWwHdI(1) < fZcUnMn Then
                    fZcUnMn = fDfZcWwHdI(1)
                End If
                If fDfZcWwHdO(4) > fZcUnMx Then
                    fZcUnMx = fDfZcWwHdO(4)
                End If
            End If
        End If
        ' Y is shifted by the bundle height above ground and Z by the Z origin offset. X was
        ' already shifted inside its branches.
        fYcUnMn = fYcUnMn + Dataset.HeightOfBundleAboveGround
        fYcUnMx = fYcUnMx + Dataset.HeightOfBundleAboveGround
        fZcUnMn = fZcUnMn + Dataset.OriginOffsetZ
        fZcUnMx = fZcUnMx + Dataset.OriginOffsetZ
    End Sub
#End Region
#Region "sb_IWalkways - Calculates coordinates of walkways (Section 07 of drawing package)"
    ''' <summary>
    ''' Corners follow one pattern: 1 and 3 share the start X, 2 and 4 share the end X, and all four
    ''' share one Y. The Z values then give each walkway its depth. Counts and spacings in iNWrBy
    ''' and iNWrFa hold up to two railing runs each.
    ''' </summary>
    Private Sub sb_IWalkWays(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset)
        If Dataset.DrawHeaderWalkways Then
            'Header walkways
            fXdWwHd = Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) + Dataset.BayToBayClearance
            iNWrByHd = CShort(Int(fXdWwHd / Dataset.MaxRailingPostSpacing) + 1)
            ' Starting at minus half the bay gap centres the walkway over the bay. The example
            ' runs from -100 to 2150.
            fDfXcWwHdI(1) = -Dataset.BayToBayClearance / 2
            fDfXcWwHdI(3) = fDfXcWwHdI(1)
            fDfXcWwHdO(1) = fDfXcWwHdI(1)
            fDfXcWwHdO(3) = fDfXcWwHdI(1)
            fDfXcWwHdI(2) = fXdWwHd - Dataset.BayToBayClearance / 2
            fDfXcWwHdI(4) = fDfXcWwHdI(2)
            fDfXcWwHdO(2) = fDfXcWwHdI(2)
            fDfXcWwHdO(4) = fDfXcWwHdI(2)

            ' The inlet floor sits DistanceHeaderToWalkwayFloor below inlet header point 1. The
            ' outlet floor uses outlet header point 3 instead.
            fDfYcWwHdI(1) = fDfYcHdI(1) - Dataset.DistanceHeaderToWalkwayFloor
            fDfYcWwHdI(2) = fDfYcWwHdI(1)
            fDfYcWwHdI(3) = fDfYcWwHdI(1)
            fDfYcWwHdI(4) = fDfYcWwHdI(1)
            fDfYcWwHdO(1) = fDfYcHdO(3) - Dataset.DistanceHeaderToWalkwayFloor
            fDfYcWwHdO(2) = fDfYcWwHdO(1)
            fDfYcWwHdO(3) = fDfYcWwHdO(1)
            fDfYcWwHdO(4) = fDfYcWwHdO(1)

            ' The inlet walkway sits on the outer side of the inlet header, spanning toward lower
            ' Z. The outlet walkway mirrors it toward higher Z from the outlet header.
            fDfZcWwHdI(3) = fDfZcHdI(1) - Dataset.OffsetHeaderWalkwaysToHeaders
            fDfZcWwHdI(4) = fDfZcWwHdI(3)
            fDfZcWwHdI(1) = fDfZcWwHdI(3) - Dataset.HeaderWalkwayWidth
            fDfZcWwHdI(2) = fDfZcWwHdI(1)
            fDfZcWwHdO(1) = fDfZcHdO(3) + Dataset.OffsetHeaderWalkwaysToHeaders
            fDfZcWwHdO(2) = fDfZcWwHdO(1)
            fDfZcWwHdO(3) = fDfZcWwHdO(1) + Dataset.HeaderWalkwayWidth
            fDfZcWwHdO(4) = fDfZcWwHdO(3)
        End If

        If Dataset.DrawWalkwaysBetweenBays Then
            'Between Bay walkways
            fXdWwBy = Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) + Dataset.BayToBayClearance
            ' Without fan walkways the railing is one run over the full length, and run 2 is set
            ' to zero. With them, two runs lie on either side of the fan walkway, shifted by the
            ' fan offsets. Example: length 2250, fan walkway 800, offsets 100 and 0, maximum
            ' spacing 1000. Run 1 is 725+100 = 825, giving 1 section of 825. Run 2 is 725-100 =
            ' 625, giving 1 section of 625.
            If Not Dataset.DrawWalkwaysUnderFans Then
                iNWrBy(1) = CShort(Int(fXdWwBy / Dataset.MaxRailingPostSpacing) + 1)
                fXdWwByWr(1) = fXdWwBy / iNWrBy(1)
                iNWrBy(2) = 0
                fXdWwByWr(2) = 0.0#
            Else
                iNWrBy(1) = CShort(Int(((fXdWwBy - Dataset.FanWalkwayWidth) / 2 + Dataset.OffsetOfFanWalkwaysFromFan + Dataset.XOffsetOfFanFromPlenum) / Dataset.MaxRailingPostSpacing) + 1)
                ' A count of at least 1 prevents division by zero. If the offsets make a run
                ' negative, the spacing becomes negative too.
                If iNWrBy(1) < 1 Then
                    iNWrBy(1) = 1
                End If
                fXdWwByWr(1) = ((fXdWwBy - Dataset.FanWalkwayWidth) / 2 + Dataset.OffsetOfFanWalkwaysFromFan + Dataset.XOffsetOfFanFromPlenum) / iNWrBy(1)
                iNWrBy(2) = CShort(Int(((fXdWwBy - Dataset.FanWalkwayWidth) / 2 - Dataset.OffsetOfFanWalkwaysFromFan - Dataset.XOffsetOfFanFromPlenum) / Dataset.MaxRailingPostSpacing) + 1)
                If iNWrBy(2) < 1 Then
                    iNWrBy(2) = 1
                End If
                fXdWwByWr(2) = ((fXdWwBy - Dataset.FanWalkwayWidth) / 2 - Dataset.OffsetOfFanWalkwaysFromFan - Dataset.XOffsetOfFanFromPlenum) / iNWrBy(2)
            End If

            fDfXcWwBy(1) = -Dataset.BayToBayClearance / 2
            fDfXcWwBy(3) = fDfXcWwBy(1)
            fDfXcWwBy(2) = fXdWwBy - Dataset.BayToBayClearance / 2
            fDfXcWwBy(4) = fDfXcWwBy(2)

            ' Forced-draft units place bay and fan walkways below fDfYcFe point 1. Other types use
            ' the midpoint of fDfYcSf points 1 and 4. BayAndFanWalkwaysBelowFanRings is subtracted
            ' in both cases.
            If Dataset.FanType = ACFanType.A30ForcedDraft Then
                fDfYcWwBy(1) = fDfYcFe(1) - Dataset.BayAndFanWalkwaysBelowFanRings
            Else
                fDfYcWwBy(1) = (fDfYcSf(1) + fDfYcSf(4)) / 2 - Dataset.BayAndFanWalkwaysBelowFanRings
            End If
            fDfYcWwBy(2) = fDfYcWwBy(1)
            fDfYcWwBy(3) = fDfYcWwBy(1)
            fDfYcWwBy(4) = fDfYcWwBy(1)

            ' The bay walkway is centred on a reference, shifted by OffsetOfBayWalkways, and given
            ' BayWalkwayWidth. The reference is the midpoint of plenum points 1 and 3 when there
            ' are no fans, the first fan when there is one, and the midpoint of the first two fans
            ' when there are more. If NumberOfFansPerBay is negative, no branch matches and
            ' fDfZcWwBy keeps its earlier values.
            If Dataset.NumberOfFansPerBay = 0 Then
                fDfZcWwBy(1) = (fDfZcPn(1) + fDfZcPn(3)) / 2 + Dataset.OffsetOfBayWalkways - Dataset.BayWalkwayWidth / 2
                fDfZcWwBy(2) = fDfZcWwBy(1)
                fDfZcWwBy(3) = fDfZcWwBy(1) + Dataset.BayWalkwayWidth
                fDfZcWwBy(4) = fDfZcWwBy(3)
            ElseIf Dataset.NumberOfFansPerBay = 1 Then
                fDfZcWwBy(1) = fDfZcFa(1) + Dataset.OffsetOfBayWalkways - Dataset.BayWalkwayWidth / 2
                fDfZcWwBy(2) = fDfZcWwBy(1)
                fDfZcWwBy(3) = fDfZcWwBy(1) + Dataset.BayWalkwayWidth
                fDfZcWwBy(4) = fDfZcWwBy(3)
            ElseIf Dataset.NumberOfFansPerBay > 1 Then
                fDfZcWwBy(1) = (fDfZcFa(1) + fDfZcFa(2)) / 2 + Dataset.OffsetOfBayWalkways - Dataset.BayWalkwayWidth / 2
                fDfZcWwBy(2) = fDfZcWwBy(1)
                fDfZcWwBy(3) = fDfZcWwBy(1) + Dataset.BayWalkwayWidth
                fDfZcWwBy(4) = fDfZcWwBy(3)
            End If
        End If

        If Dataset.DrawWalkwaysUnderFans Then
            'Fan walkways
            fZdWwFa = fDfZcFa(Dataset.NumberOfFansPerBay) - fDfZcFa(1) + 2 * Dataset.LengthOfFanWalkwaysBeyondFirstAndLastFan

            ' Across X, the walkway is centred on the first fan and shifted by
            ' OffsetOfFanWalkwaysFromFan.
            fDfXcWwFa(1) = fDfXcFa(1) - Dataset.FanWalkwayWidth / 2 + Dataset.OffsetOfFanWalkwaysFromFan
            fDfXcWwFa(3) = fDfXcWwFa(1)
            fDfXcWwFa(2) = fDfXcWwFa(1) + Dataset.FanWalkwayWidth
            fDfXcWwFa(4) = fDfXcWwFa(2)

            ' This uses the same Y rule as the bay walkways, so both walkways share one floor
            ' level.
            If Dataset.FanType = ACFanType.A30ForcedDraft Then
                fDfYcWwFa(1) = fDfYcFe(1) - Dataset.BayAndFanWalkwaysBelowFanRings
            Else
                fDfYcWwFa(1) = (fDfYcSf(1) + fDfYcSf(4)) / 2 - Dataset.BayAndFanWalkwaysBelowFanRings
            End If
            fDfYcWwFa(2) = fDfYcWwFa(1)
            fDfYcWwFa(3) = fDfYcWwFa(1)
            fDfYcWwFa(4) = fDfYcWwFa(1)

            fDfZcWwFa(1) = fDfZcFa(1) - Dataset.LengthOfFanWalkwaysBeyondFirstAndLastFan
            fDfZcWwFa(2) = fDfZcWwFa(1)
            fDfZcWwFa(3) = fDfZcFa(Dataset.NumberOfFansPerBay) + Dataset.LengthOfFanWalkwaysBeyondFirstAndLastFan
            fDfZcWwFa(4) = fDfZcWwFa(3)

            If Not Dataset.DrawWalkwaysBetweenBays Then
                ' With no bay walkway to interrupt it, the fan walkway has a single railing run
                ' over its whole length.
                iNWrFa(1) = CShort(Int(fZdWwFa / Dataset.MaxRailingPostSpacing) + 1)
                fZdWwFaWr(1) = fZdWwFa / iNWrFa(1)
                iNWrFa(2) = 0
                fZdWwFaWr(2) = 0.0#
            Else
                ' With bay walkways also drawn, the fan walkway railing is split at the bay
                ' walkway. Run 1 goes from the fan walkway start to the bay walkway's near edge
                ' and run 2 from its far edge to the fan walkway end. This needs fDfZcWwBy from
                ' the block above in this same call.
                ' A run is negative when the bay walkway reaches past the fan walkway end. As
                ' for the bay runs, the count is held at 1 or more, so nothing divides by zero.
                iNWrFa(1) = CShort(Int((fDfZcWwBy(1) - fDfZcWwFa(1)) / Dataset.MaxRailingPostSpacing) + 1)
                If iNWrFa(1) < 1 Then
                    iNWrFa(1) = 1
                End If
                fZdWwFaWr(1) = (fDfZcWwBy(1) - fDfZcWwFa(1)) / iNWrFa(1)

                iNWrFa(2) = CShort(Int((fDfZcWwFa(3) - fDfZcWwBy(3)) / Dataset.MaxRailingPostSpacing) + 1)
                If iNWrFa(2) < 1 Then
                    iNWrFa(2) = 1
                End If
                fZdWwFaWr(2) = (fDfZcWwFa(3) - fDfZcWwBy(3)) / iNWrFa(2)
            End If
        End If
    End Sub
#End Region
#End Region
End Module
