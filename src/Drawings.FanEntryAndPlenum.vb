' Draws the fan entry (the shaped transition at each fan) and the plenum of an air-cooler fan unit
' for one of three views, chosen by the sView string "XY", "XZ" or "ZY". Because sView is typed
' Object, Option Strict Off lets these string comparisons resolve at run time. Both routines use
' the module-level scratch arrays fXc/fYc for polygon corners, and each recomputes the bay origin
' fXcSf1 from the bay index before drawing that bay. Every brush created here is deleted under the
' same condition that created it, while the shared pens are only selected.
Option Strict Off
Option Explicit On

Imports ATVDrawUtils
Imports AspenTech.EDR.Drawing
Imports AspenTech.EDR.Infrastructure

Partial Module Drawings

#Region "Module-level declarations"

    'Drawing objects

#End Region

#Region "Sub drawings for AC FBox"

    Private Sub sb_MFanEntry(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object)
        'DESCRIPTION:
        'Draw fan entry into the plenum of each Bundle Bay of the Fan Unit.
        'Called By:
        'M_Fan
        'High Level Flow:
        'A) Draw Fan Entry for each bay (or each fan of the bay, depending on the view).
        'Dimensional Parameters used:
        'RrRtFeSmall        :Ratio Of Entry Radius To Column 6
        'RrFeSmall          :Fan Entry Radius
        'DxDwRrRtFe         :Fan Entry Ratio
        'DzFe               :Fan Entry Diameter (Mod Fan Diam)
        'Specification and coordinate information:
        'System Type        : FBox 2002 ES
        'Complete by        : 12/21/2001
        'Reference Reqts    : CF299.xls, Col D
        Dim e, i As Short
        ' Brush for the entry shapes. It is created before the view test and deleted at the very
        ' end, so every branch, including ones that never select it, leaves no brush behind.
        Dim iClFe As Integer
        ' Only created in the XZ view with FanType 2, and deleted right after that view's bay
        ' loop.
        Dim hdcFanFootprint As Integer
        'Step 1: Set up pen + object select

        'New Code for Forming Line
        iClFe = Drawing.BrushCreate(lClFe)
        'End New Code for Forming Line
        If sView = "XY" Then
            ' In this view the entry brush stays selected for all bays; only the pen is swapped
            ' per bay.
            Drawing.ObjectSelect(iClFe)

            For e = 1 To Dataset.NumberOfBaysPerUnit

                'Step 2: Draw Fan Entry
                If mSimplifyDrawing And (e = 3 Or e = 4) Then
                    ' When mSimplifyDrawing is on, bays 3 and 4 are drawn with the grey pen and
                    ' the other bays with hdcPen1.
                    Drawing.ObjectSelect(hdcPenGrey)
                Else
                    Drawing.ObjectSelect(hdcPen1)
                End If


                ' Bay pitch is the bundles of one bay plus the clearances between them, plus the
                ' bay-to-bay gap. For example, with 2 bundles of width 1000, a bundle clearance of
                ' 50 and a bay clearance of 100, the pitch is 2*1050-50+100 = 2150, so bay 2
                ' starts 2150 past OriginOffsetX.
                fXcSf1 = Dataset.OriginOffsetX + (e - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                'draw a rectangle. This must be done every time a fanbay is rendered.

                fXc(0) = fXcSf1 + fDfXcFa(1) - fRrFe(3)
                ' Base trapezoid between entry levels 3 and 4, with half-widths fRrFe(3) and
                ' fRrFe(4). It is centred on the first fan's X offset only, so this view shows one
                ' entry per bay however many fans the bay has.
                fYc(0) = fYcSf1 + fDfYcFe(3)
                fXc(1) = fXcSf1 + fDfXcFa(1) - fRrFe(4)
                fYc(1) = fYcSf1 + fDfYcFe(4)
                fXc(2) = fXcSf1 + fDfXcFa(1) + fRrFe(4)
                fYc(2) = fYcSf1 + fDfYcFe(4)
                fXc(3) = fXcSf1 + fDfXcFa(1) + fRrFe(3)
                fYc(3) = fYcSf1 + fDfYcFe(3)
                Drawing.DrawPolygon(4, fXc, fYc)

                ' Type 1 adds nothing to the base trapezoid. Type 2 adds a second trapezoid
                ' between levels 2 and 3. Types 3 to 6 add that trapezoid in hdcPen0 plus two
                ' curved corners. Any other value leaves only the base trapezoid and the closing
                ' line.
                Select Case Dataset.FanEntryType
                    'Square Fan Entry
                    Case 1

                    Case 2

                        fXc(0) = fXcSf1 + fDfXcFa(1) - fRrFe(2)
                        fYc(0) = fYcSf1 + fDfYcFe(2)
                        fXc(1) = fXcSf1 + fDfXcFa(1) - fRrFe(3)
                        fYc(1) = fYcSf1 + fDfYcFe(3)
                        fXc(2) = fXcSf1 + fDfXcFa(1) + fRrFe(3)
                        fYc(2) = fYcSf1 + fDfYcFe(3)
                        fXc(3) = fXcSf1 + fDfXcFa(1) + fRrFe(2)
                        fYc(3) = fYcSf1 + fDfYcFe(2)
                        Drawing.DrawPolygon(4, fXc, fYc)
                    Case 3, 4, 5, 6
                        Drawing.ObjectSelect(hdcPen0)

                        fXc(0) = fXcSf1 + fDfXcFa(1) - fRrFe(2)
                        fYc(0) = fYcSf1 + fDfYcFe(2)
                        fXc(1) = fXcSf1 + fDfXcFa(1) - fRrFe(3)
                        fYc(1) = fYcSf1 + fDfYcFe(3)
                        fXc(2) = fXcSf1 + fDfXcFa(1) + fRrFe(3)
                        fYc(2) = fYcSf1 + fDfYcFe(3)
                        fXc(3) = fXcSf1 + fDfXcFa(1) + fRrFe(2)
                        fYc(3) = fYcSf1 + fDfYcFe(2)
                        Drawing.DrawPolygon(4, fXc, fYc)

                        Drawing.ObjectSelect(hdcPen2)
                        ' Quarter ellipses: 270 to 360 degrees at the left level-2 corner and 180
                        ' to 270 at the right one, both at level-3 height. Their axes scale with
                        ' the fan, so a fan diameter of 3000 with ratios 0.1 and 0.15 gives 300
                        ' and 450.
                        Drawing.DrawEllipse(0, fRrRtFe * Dataset.FanDiameter, Dataset.FanEntryRatio * Dataset.FanDiameter, 270, 360, fXcSf1 + fDfXcFa(1) - fRrFe(2), fYcSf1 + fDfYcFe(3))
                        Drawing.DrawEllipse(0, fRrRtFe * Dataset.FanDiameter, Dataset.FanEntryRatio * Dataset.FanDiameter, 180, 270, fXcSf1 + fDfXcFa(1) + fRrFe(2), fYcSf1 + fDfYcFe(3))


                End Select

                ' Closing line at level 1, spanning plus or minus fRrFe(1). It uses whatever pen
                ' was selected last, so for types 3 to 6 it comes out in hdcPen2 rather than the
                ' bay pen.
                Drawing.DrawLine(fXcSf1 + fDfXcFa(1) - fRrFe(1), fYcSf1 + fDfYcFe(1), fXcSf1 + fDfXcFa(1) + fRrFe(1), fYcSf1 + fDfYcFe(1))

            Next e


            'New Code for Forming Line
        Else
            ' Only FanType 1 or 2 draws anything in this view.
            If sView = "XZ" Then 'Applicable to A - AC only

                If Dataset.FanType = 1 Then 'Forming
                    For e = 1 To Dataset.NumberOfBaysPerUnit
                        If mSimplifyDrawing And (e = 3 Or e = 4) Then
                            Drawing.ObjectSelect(hdcPenGrey)
                        Else
                            Drawing.ObjectSelect(hdcPen1)
                        End If


                        fXcSf1 = Dataset.OriginOffsetX + (e - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                        For i = 1 To Dataset.NumberOfFansPerBay
                            ' Each fan of each bay is drawn as a full circle of FanDiameter, built
                            ' from two half arcs around its centre (fDfXcFa(i), fDfZcFa(i)).
                            Drawing.DrawArc(-1, Dataset.FanDiameter / 2, 0, 180, fXcSf1 + fDfXcFa(i), fZcSf1 + fDfZcFa(i), False)
                            Drawing.DrawArc(-1, Dataset.FanDiameter / 2, 180, 360, fXcSf1 + fDfXcFa(i), fZcSf1 + fDfZcFa(i), False)
                        Next i
                    Next e

                ElseIf Dataset.FanType = 2 Then
                    ' Footprint brush shared by every fan circle in this branch.
                    hdcFanFootprint = Drawing.BrushCreate(lClBnU)

                    For e = 1 To Dataset.NumberOfBaysPerUnit
                        If mSimplifyDrawing And (e = 3 Or e = 4) Then
                            Drawing.ObjectSelect(hdcPenGrey)
                        Else
                            Drawing.ObjectSelect(hdcPen1)
                        End If


                        fXcSf1 = Dataset.OriginOffsetX + (e - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                        For i = 1 To Dataset.NumberOfFansPerBay

                            ' Reselected for each fan because the footprint brush replaced it at
                            ' the end of the previous pass.
                            Drawing.ObjectSelect(iClFe)

                            ' Two concentric circles with radii fRrFe(1) and fRrFe(2), followed by
                            ' the full fan-diameter footprint with the other brush.
                            Drawing.DrawArc(0, fRrFe(1), 0, 360, fXcSf1 + fDfXcFa(i), fZcSf1 + fDfZcFa(i), False)
                            Drawing.DrawArc(0, fRrFe(2), 0, 360, fXcSf1 + fDfXcFa(i), fZcSf1 + fDfZcFa(i), False)

                            'New Code for Forming
                            Drawing.ObjectSelect(hdcFanFootprint)
                            Drawing.DrawArc(0, Dataset.FanDiameter / 2, 0, 360, fXcSf1 + fDfXcFa(i), fZcSf1 + fDfZcFa(i), False) 'Fan Footprint

                        Next i
                    Next e
                    ' Deleted only after both loops finish, since each fan reselects it.
                    Drawing.ObjectDelete(hdcFanFootprint)
                End If

            ElseIf sView = "ZY" Then
                ' There is no bay loop here: the fans are laid out once along Z, from origin
                ' fZcSf1. The shapes repeat the XY branch with Z offsets in place of X.
                Drawing.ObjectSelect(iClFe)

                For i = 1 To Dataset.NumberOfFansPerBay

                    fXc(0) = fZcSf1 + fDfZcFa(i) - fRrFe(3)
                    fYc(0) = fYcSf1 + fDfYcFe(3)
                    fXc(1) = fZcSf1 + fDfZcFa(i) - fRrFe(4)
                    fYc(1) = fYcSf1 + fDfYcFe(4)
                    fXc(2) = fZcSf1 + fDfZcFa(i) + fRrFe(4)
                    fYc(2) = fYcSf1 + fDfYcFe(4)
                    fXc(3) = fZcSf1 + fDfZcFa(i) + fRrFe(3)
                    fYc(3) = fYcSf1 + fDfYcFe(3)
                    Drawing.DrawPolygon(4, fXc, fYc)

                    ' No pen is reselected inside this loop, so a pen chosen in cases 3 to 6 stays
                    ' selected for the next fan's base trapezoid.
                    Select Case Dataset.FanEntryType
                        'Square Fan Entry
                        Case 1

                        Case 2

                            'Draw the fan entry areas

                            fXc(0) = fZcSf1 + fDfZcFa(i) - fRrFe(2)
                            fYc(0) = fYcSf1 + fDfYcFe(2)
                            fXc(1) = fZcSf1 + fDfZcFa(i) - fRrFe(3)
                            fYc(1) = fYcSf1 + fDfYcFe(3)
                            fXc(2) = fZcSf1 + fDfZcFa(i) + fRrFe(3)
                            fYc(2) = fYcSf1 + fDfYcFe(3)
                            fXc(3) = fZcSf1 + fDfZcFa(i) + fRrFe(2)
                            fYc(3) = fYcSf1 + fDfYcFe(2)
                            Drawing.DrawPolygon(4, fXc, fYc)
                        Case 3, 4, 5, 6
                            'Draw the fan entry areas

                            Drawing.ObjectSelect(hdcPen0)

                            fXc(0) = fZcSf1 + fDfZcFa(i) - fRrFe(2)
                            fYc(0) = fYcSf1 + fDfYcFe(2)
                            fXc(1) = fZcSf1 + fDfZcFa(i) - fRrFe(3)
                            fYc(1) = fYcSf1 + fDfYcFe(3)
                            fXc(2) = fZcSf1 + fDfZcFa(i) + fRrFe(3)
                            fYc(2) = fYcSf1 + fDfYcFe(3)
                            fXc(3) = fZcSf1 + fDfZcFa(i) + fRrFe(2)
                            fYc(3) = fYcSf1 + fDfYcFe(2)
                            Drawing.DrawPolygon(4, fXc, fYc)

                            Drawing.ObjectSelect(hdcPen2)
                            Drawing.DrawEllipse(0, fRrRtFe * Dataset.FanDiameter, Dataset.FanEntryRatio * Dataset.FanDiameter, 270, 360, fZcSf1 + fDfZcFa(i) - fRrFe(2), fYcSf1 + fDfYcFe(3))
                            Drawing.DrawEllipse(0, fRrRtFe * Dataset.FanDiameter, Dataset.FanEntryRatio * Dataset.FanDiameter, 180, 270, fZcSf1 + fDfZcFa(i) + fRrFe(2), fYcSf1 + fDfYcFe(3))

                    End Select

                    ' Level-1 closing line for this fan, drawn with the currently selected pen.
                    Drawing.DrawLine(fZcSf1 + fDfZcFa(i) - fRrFe(1), fYcSf1 + fDfYcFe(1), fZcSf1 + fDfZcFa(i) + fRrFe(1), fYcSf1 + fDfYcFe(1))
                Next i

            End If
        End If
        'End New Code for Forming Line


        'Delete the temporary objects created to use in the function,
        'thus preventing memory leaks.
        Drawing.ObjectDelete(iClFe)

    End Sub

    ''' <summary>
    ''' PlenumType 1 hands the outline to sb_Fbox. PlenumType 2 draws a tapered plenum from its
    ''' edges down to a fan opening of width FanDiameter*FanDiameterRatio. The XZ view only draws
    ''' when FanType is 2. Any other plenum type draws nothing.
    ''' </summary>
    Private Sub sb_MPlenum(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object)
        Dim e, i As Short
        Dim hdcPln4 As Integer
        ' Despite the Y in their names, these hold the Z bounds of one fan's strip of the plenum.
        Dim fFanLeftCornerY As Single
        Dim fFanRightCornerY As Single

        If sView = "XY" Then

            ' Brush and pen are selected once for all bays, then deleted after the loop under the
            ' same PlenumType test.
            If Dataset.PlenumType = 2 Then
                hdcPln4 = Drawing.BrushCreate(lClPnS)
                Drawing.ObjectSelect(hdcPln4)
                Drawing.ObjectSelect(hdcPen2)
            End If

            For e = 1 To Dataset.NumberOfBaysPerUnit
                fXcSf1 = Dataset.OriginOffsetX + (e - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                ' fXcSf1 and mCurrentUnit are assigned before sb_Fbox is called, so they hold this
                ' bay's values during that call.
                mCurrentUnit = e
                Select Case Dataset.PlenumType
                    Case 1
                        Call sb_Fbox(Drawing, Dataset, "XY", "Pln", 1, 6, lClPnS)
                    Case 2
                        If Dataset.FanType = 1 Then     'For Forming
                            ' Forming fans run from plenum points 5 and 6 to entry level 4, and
                            ' FanType 2 runs from points 1 and 2 to level 1. Any other fan type
                            ' draws no plenum here.
                            fXc(0) = fXcSf1 + fDfXcPn(5)
                            fYc(0) = fYcSf1 + fDfYcPn(5)
                            ' Half the opening width. For example, FanDiameter 3000 and
                            ' FanDiameterRatio 0.9 give 1350 on each side of the fan centre.
                            fXc(1) = fXcSf1 + fDfXcFa(1) - (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2
                            fYc(1) = fYcSf1 + fDfYcFe(4)
                            fXc(2) = fXcSf1 + fDfXcFa(1) + (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2
                            fYc(2) = fYcSf1 + fDfYcFe(4)
                            fXc(3) = fXcSf1 + fDfXcPn(6)
                            fYc(3) = fYcSf1 + fDfYcPn(6)
                            Drawing.DrawPolygon(4, fXc, fYc)
                        ElseIf Dataset.FanType = 2 Then 'For Supression
                            fXc(0) = fXcSf1 + fDfXcPn(1)
                            fYc(0) = fYcSf1 + fDfYcPn(1)
                            fXc(1) = fXcSf1 + fDfXcFa(1) - (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2
                            fYc(1) = fYcSf1 + fDfYcFe(1)
                            fXc(2) = fXcSf1 + fDfXcFa(1) + (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2
                            fYc(2) = fYcSf1 + fDfYcFe(1)
                            fXc(3) = fXcSf1 + fDfXcPn(2)
                            fYc(3) = fYcSf1 + fDfYcPn(2)
                            Drawing.DrawPolygon(4, fXc, fYc)
                        End If
                End Select


            Next e
            If Dataset.PlenumType = 2 Then
                Drawing.ObjectDelete(hdcPln4)
            End If
        ElseIf sView = "XZ" And Dataset.FanType = 2 Then
            If Dataset.PlenumType = 2 Then
                hdcPln4 = Drawing.BrushCreate(lClPnS)
                Drawing.ObjectSelect(hdcPln4)
                Drawing.ObjectSelect(hdcPen2)
            End If

            For e = 1 To Dataset.NumberOfBaysPerUnit
                mCurrentUnit = e
                fXcSf1 = Dataset.OriginOffsetX + (e - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                Select Case Dataset.PlenumType
                    Case 1
                        ' Both plenum types draw the base box; type 2 then adds a taper for each
                        ' fan.
                        Call sb_Fbox(Drawing, Dataset, "XZ", "Pln", 1, 4, lClPnU)
                    Case 2
                        Call sb_Fbox(Drawing, Dataset, "XZ", "Pln", 1, 4, lClPnU)

                        For i = 1 To Dataset.NumberOfFansPerBay

                            ' The plenum depth from fDfZcPn(1) to fDfZcPn(3) is split into equal
                            ' strips, one per fan. With bounds 0 and 6000 and 3 fans, fan 2's
                            ' strip runs from 2000 to 4000, offset by fZcSf1.
                            fFanLeftCornerY = fZcSf1 + fDfZcPn(1) + (fDfZcPn(3) - fDfZcPn(1)) * (i - 1) / Dataset.NumberOfFansPerBay
                            fFanRightCornerY = fZcSf1 + fDfZcPn(1) + (fDfZcPn(3) - fDfZcPn(1)) * i / Dataset.NumberOfFansPerBay

                            ' Divider across the plenum width at the strip's far edge; the last
                            ' fan's divider lands on fDfZcPn(3).
                            Drawing.DrawLine(fXcSf1 + fDfXcPn(1), fFanRightCornerY, fXcSf1 + fDfXcPn(2), fFanRightCornerY)

                            ' Square opening centred on the fan. Only corners 0 and 2 are filled,
                            ' because DrawBox needs just two opposite corners.
                            fXc(0) = fXcSf1 + fDfXcFa(i) - (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2
                            fYc(0) = fZcSf1 + fDfZcFa(i) - (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2
                            fXc(2) = fXcSf1 + fDfXcFa(i) + (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2
                            fYc(2) = fZcSf1 + fDfZcFa(i) + (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2

                            Drawing.DrawBox(fXc(0), fYc(0), fXc(2), fYc(2))

                            ' Four lines join the opening's corners to the strip's corners on the
                            ' plenum's X edges fDfXcPn(1) and fDfXcPn(2).
                            Drawing.DrawLine(fXc(0), fYc(0), fXcSf1 + fDfXcPn(1), fFanLeftCornerY)
                            Drawing.DrawLine(fXc(0), fYc(2), fXcSf1 + fDfXcPn(1), fFanRightCornerY)

                            Drawing.DrawLine(fXc(2), fYc(2), fXcSf1 + fDfXcPn(2), fFanRightCornerY)
                            Drawing.DrawLine(fXc(2), fYc(0), fXcSf1 + fDfXcPn(2), fFanLeftCornerY)
                        Next i

                    Case Else
                End Select
            Next e
            If Dataset.PlenumType = 2 Then
                Drawing.ObjectDelete(hdcPln4)
            End If

        ElseIf sView = "ZY" Then
            Select Case Dataset.PlenumType
                Case 1
                    Call sb_Fbox(Drawing, Dataset, "ZY", "Pln", 2, 8, lClPnS)
                Case 2
                    ' Only the pen is selected in this case; no brush is created for this view.
                    Drawing.ObjectSelect(hdcPen2)

                    ' FanType 1 puts the wide plenum edge at level 5 and the opening at level 1;
                    ' every other fan type swaps the two.
                    If Dataset.FanType = 1 Then
                        fYc(0) = fYcSf1 + fDfYcPn(5)
                        fYc(2) = fYcSf1 + fDfYcPn(1)
                    Else
                        fYc(0) = fYcSf1 + fDfYcPn(1)
                        fYc(2) = fYcSf1 + fDfYcPn(5)
                    End If
                    For i = 1 To Dataset.NumberOfFansPerBay
                        fFanLeftCornerY = fZcSf1 + fDfZcPn(1) + (fDfZcPn(3) - fDfZcPn(1)) * (i - 1) / Dataset.NumberOfFansPerBay
                        fFanRightCornerY = fZcSf1 + fDfZcPn(1) + (fDfZcPn(3) - fDfZcPn(1)) * i / Dataset.NumberOfFansPerBay


                        fXc(1) = fZcSf1 + fDfZcFa(i) - (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2
                        fXc(2) = fZcSf1 + fDfZcFa(i) + (Dataset.FanDiameter * Dataset.FanDiameterRatio) / 2

                        ' Three lines per fan: from the strip start at the edge level to the
                        ' opening's left side, across the opening, and back up to the strip end.
                        ' The Z values are passed as horizontal coordinates.
                        Drawing.DrawLine(fFanLeftCornerY, fYc(0), fXc(1), fYc(2))
                        Drawing.DrawLine(fXc(1), fYc(2), fXc(2), fYc(2))
                        Drawing.DrawLine(fXc(2), fYc(2), fFanRightCornerY, fYc(0))


                    Next i

                Case Else
            End Select
        End If

    End Sub


#End Region
End Module
