' Draws the inlet or outlet nozzles of the equipment in one of three views by calling sb_FNcir and
' sb_FNbox once per drawing step. For the XY and XZ views it walks every bay and every bundle in
' each bay. Before it issues any calls for a bundle, it stores the bay number in mCurrentUnit and
' the bundle's x position in fXcSf1. Which calls run, in what order and with which diameters
' depends on whether fAnTu1 plus the dataset orientation lies below, near or above a right angle.
' When iSwBn is 1 only the first bay and bundle are drawn, and the ZY view draws nozzle 1 once
' with no loop.
Imports AspenTech.EDR.Drawing

Partial Module Drawings
#Region "Module Level Variables"
    '*
    '**********************************************************************************
    '*  Module level declarations
    '**********************************************************************************
    '*
    '** Current unit; used for multi bay/multi bundle equipment

#End Region

#Region "Drawing Modules"
    '*
    '*
    '=======================================================================
    '   Private Sub sb_MNozzles
    '   Purpose:    Draws ATVAC Nozzles
    '   Passed:     Drawing object
    '               Description of Dataset variables
    '               View to be drawn (XY, XZ or ZY)
    '               Flag indicating the nozzles to be drawn
    '               NzI  - Inlet Nozzles
    '               NzO  - Outlet Nozzles
    '
    '=======================================================================
    Private Sub sb_MNozzles(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object, ByRef sEqp As Object)
        Dim i As Short
        Dim j As Short
        Dim k As Short
        ' 22 / 7 is floating-point division in VB, so fPi is about 3.142857; every angle threshold
        ' below is built from it, for example 89.9 * fPi / 180 is about 1.5697 and 90.1 * fPi /
        ' 180 is about 1.5732.
        Dim fPi As Single = 22 / 7

        'Nozzle Flange
        If sView = "XY" Then
            ' With zero bays, or zero bundles per bay, these loops never run and nothing is drawn.
            For i = 1 To Dataset.NumberOfBaysPerUnit    'BAYS
                ' mCurrentUnit takes the bay index, not the bundle index, and is set before any
                ' call for that bay.
                mCurrentUnit = i
                ' For each bundle fXcSf1 becomes the origin offset, plus the bundles before it in
                ' this bay, plus the full width of the earlier bays. One bay spans its bundles
                ' with the clearances between them, then the bay clearance. With offset 0, fXdSfW
                ' 2000, bundle clearance 50, bay clearance 300 and two bundles per bay, bay 2
                ' bundle 2 gives 2050 + (2 * 2050 - 50 + 300) = 6400. None of the calls below
                ' takes an x position, so this assignment must come first.
                For j = 1 To Dataset.NumberOfBundlesPerBay  'BUNDLES
                    '*** Set pointers to first Section of equipment
                    fXcSf1 = Dataset.OriginOffsetX + (j - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)

                    ' An sEqp other than NzI or NzO draws nothing, though the loops still run and
                    ' still update mCurrentUnit and fXcSf1.
                    If sEqp = "NzI" Then
                        ' Only a lower bound is tested in this view: a total angle below about
                        ' 1.5697 takes the first sequence, and anything from there up, including
                        ' an exact right angle of 1.5708, takes the Else sequence.
                        If fAnTu1 + Dataset.InletNozzleOrientation < (89.9 * fPi / 180) Then
                            'Inlet Nozzles
                            For k = 1 To Dataset.NumberOfInletNozzles
                                ' This sequence works from section 3 down to section 1, passing
                                ' the flange diameter for sections 3 and 2 and the outside
                                ' diameter for section 1; lClNzIL appears on just one of the five
                                ' calls.
                                sb_FNcir(Drawing, Dataset, "XY", "NzI", 3, k, Dataset.InletNozzleFlangeDiameter, lClNzIS)
                                sb_FNbox(Drawing, Dataset, "XY", "NzI", 2, k, Dataset.InletNozzleFlangeDiameter, lClNzIS)
                                sb_FNcir(Drawing, Dataset, "XY", "NzI", 2, k, Dataset.InletNozzleFlangeDiameter, lClNzIL)
                                sb_FNcir(Drawing, Dataset, "XY", "NzI", 2, k, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                                sb_FNbox(Drawing, Dataset, "XY", "NzI", 1, k, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                            Next k
                        Else
                            'Inlet Nozzles
                            For k = 1 To Dataset.NumberOfInletNozzles
                                '***+** straight
                                sb_FNcir(Drawing, Dataset, "XY", "NzI", 1, k, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                                ' Across this branch section 1 uses the outside diameter and
                                ' section 2 the flange diameter. Section 3 gets the flange
                                ' diameter with lClNzIU, then the inside diameter with 0 as the
                                ' last argument.
                                sb_FNbox(Drawing, Dataset, "XY", "NzI", 1, k, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                                sb_FNcir(Drawing, Dataset, "XY", "NzI", 2, k, Dataset.InletNozzleFlangeDiameter, lClNzIS)
                                sb_FNbox(Drawing, Dataset, "XY", "NzI", 2, k, Dataset.InletNozzleFlangeDiameter, lClNzIS)
                                sb_FNcir(Drawing, Dataset, "XY", "NzI", 3, k, Dataset.InletNozzleFlangeDiameter, lClNzIU)
                                sb_FNcir(Drawing, Dataset, "XY", "NzI", 3, k, Dataset.InletNozzleInsideDiameter, 0)
                            Next k
                        End If
                    ElseIf sEqp = "NzO" Then
                        ' Outlet nozzles test against the negative threshold, about -1.5697: only
                        ' a total angle below it takes the sequence that runs from section 1 up to
                        ' section 3, the reverse of the inlet rule above.
                        If fAnTu1 + Dataset.OutletNozzleOrientation < (-89.9 * fPi / 180) Then
                            'Outlet Nozzles
                            For k = 1 To Dataset.NumberOfOutletNozzles
                                '***+** on y-axis
                                sb_FNcir(Drawing, Dataset, "XY", "NzO", 1, k, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                                sb_FNbox(Drawing, Dataset, "XY", "NzO", 1, k, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                                sb_FNcir(Drawing, Dataset, "XY", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
                                sb_FNbox(Drawing, Dataset, "XY", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
                                sb_FNcir(Drawing, Dataset, "XY", "NzO", 3, k, Dataset.OutletNozzleFlangeDiameter, lClNzOL)
                                sb_FNcir(Drawing, Dataset, "XY", "NzO", 3, k, Dataset.OutletNozzleInsideDiameter, 0)
                            Next k
                        Else
                            'Outlet Nozzles
                            For k = 1 To Dataset.NumberOfOutletNozzles
                                '***+** on y-axis
                                sb_FNcir(Drawing, Dataset, "XY", "NzO", 3, k, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
                                ' Here the order runs from section 3 down to section 1 with
                                ' lClNzOU on the section 2 flange, matching the shape of the first
                                ' inlet sequence.
                                sb_FNbox(Drawing, Dataset, "XY", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
                                sb_FNcir(Drawing, Dataset, "XY", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOU)
                                sb_FNcir(Drawing, Dataset, "XY", "NzO", 2, k, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                                sb_FNbox(Drawing, Dataset, "XY", "NzO", 1, k, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                            Next k
                        End If
                    End If

                    ' With iSwBn equal to 1, forcing j to the bundle count makes Next j step past
                    ' the end, so only bundle 1 is drawn in each bay.
                    If iSwBn = 1 Then
                        j = Dataset.NumberOfBundlesPerBay
                    End If
                Next j
                ' The same assignment on i ends the bay loop after bay 1, so iSwBn = 1 yields a
                ' single bay and bundle in total.
                If iSwBn = 1 Then
                    i = Dataset.NumberOfBaysPerUnit
                End If
            Next i

        ElseIf sView = "XZ" Then
            ' The XZ view repeats the XY view's bay and bundle walk and fXcSf1 formula unchanged;
            ' only the angle tests and call sequences differ.
            For i = 1 To Dataset.NumberOfBaysPerUnit    'BAYS
                mCurrentUnit = i
                For j = 1 To Dataset.NumberOfBundlesPerBay  'BUNDLES
                    '*** Set pointers to first Section of equipment
                    fXcSf1 = Dataset.OriginOffsetX + (j - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)

                    If sEqp = "NzI" Then
                        ' Unlike XY, this view splits inlet angles three ways. A total below about
                        ' 1.5697 or above about 1.5732 gives the same six-call sequence. A total
                        ' within that band, such as exactly pi/2 at 1.5708, reaches the Else
                        ' branch.
                        If fAnTu1 + Dataset.InletNozzleOrientation < (89.9 * fPi / 180) Then
                            'Inlet Nozzles
                            For k = 1 To Dataset.NumberOfInletNozzles
                                '***+** on x-axis
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 1, k, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                                sb_FNbox(Drawing, Dataset, "XZ", "NzI", 1, k, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 2, k, Dataset.InletNozzleFlangeDiameter, lClNzIS)
                                sb_FNbox(Drawing, Dataset, "XZ", "NzI", 2, k, Dataset.InletNozzleFlangeDiameter, lClNzIS)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 3, k, Dataset.InletNozzleFlangeDiameter, lClNzIU)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 3, k, Dataset.InletNozzleInsideDiameter, 0)
                            Next k
                        ElseIf fAnTu1 + Dataset.InletNozzleOrientation > (90.1 * fPi / 180) Then
                            'Inlet Nozzles
                            For k = 1 To Dataset.NumberOfInletNozzles
                                '***+** on x-axis
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 1, k, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                                sb_FNbox(Drawing, Dataset, "XZ", "NzI", 1, k, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 2, k, Dataset.InletNozzleFlangeDiameter, lClNzIS)
                                sb_FNbox(Drawing, Dataset, "XZ", "NzI", 2, k, Dataset.InletNozzleFlangeDiameter, lClNzIS)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 3, k, Dataset.InletNozzleFlangeDiameter, lClNzIU)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 3, k, Dataset.InletNozzleInsideDiameter, 0)
                            Next k
                        Else
                            'Inlet Nozzles
                            For k = 1 To Dataset.NumberOfInletNozzles
                                '***+** on x-axis
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 3, k, Dataset.InletNozzleFlangeDiameter, lClNzIU)
                                ' In the near right-angle case only the two section 3 calls
                                ' remain, with the flange and inside diameters; sections 1 and 2
                                ' are skipped.
                                sb_FNcir(Drawing, Dataset, "XZ", "NzI", 3, k, Dataset.InletNozzleInsideDiameter, 0)
                            Next k
                        End If
                    ElseIf sEqp = "NzO" Then
                        ' Outlet angles are split the same way around minus a right angle. Below
                        ' about -1.5732 or above about -1.5697, both branches give the same
                        ' five-call sequence. A total in between draws only section 2.
                        If fAnTu1 + Dataset.OutletNozzleOrientation < (-90.1 * fPi / 180) Then
                            'Outlet Nozzles
                            For k = 1 To Dataset.NumberOfOutletNozzles
                                '***+** on y-axis
                                sb_FNcir(Drawing, Dataset, "XZ", "NzO", 3, k, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
                                sb_FNbox(Drawing, Dataset, "XZ", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOU)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzO", 2, k, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                                sb_FNbox(Drawing, Dataset, "XZ", "NzO", 1, k, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                            Next k
                        ElseIf fAnTu1 + Dataset.OutletNozzleOrientation > (-89.9 * fPi / 180) Then
                            'Outlet Nozzles
                            For k = 1 To Dataset.NumberOfOutletNozzles
                                '***+** on y-axis
                                sb_FNcir(Drawing, Dataset, "XZ", "NzO", 3, k, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
                                sb_FNbox(Drawing, Dataset, "XZ", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOU)
                                sb_FNcir(Drawing, Dataset, "XZ", "NzO", 2, k, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                                sb_FNbox(Drawing, Dataset, "XZ", "NzO", 1, k, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                            Next k
                        Else
                            'Outlet Nozzles
                            For k = 1 To Dataset.NumberOfOutletNozzles
                                '***+** on y-axis
                                sb_FNcir(Drawing, Dataset, "XZ", "NzO", 2, k, Dataset.OutletNozzleFlangeDiameter, lClNzOU)
                                ' Both calls in the near minus-right-angle case pass lClNzOU,
                                ' whereas the other outlet branches pass lClNzOS with the outside
                                ' diameter.
                                sb_FNcir(Drawing, Dataset, "XZ", "NzO", 2, k, Dataset.OutletNozzleOutsideDiameter, lClNzOU)
                            Next k
                        End If
                    End If

                    ' As in the XY view, iSwBn = 1 cuts both loops short after their first pass.
                    If iSwBn = 1 Then
                        j = Dataset.NumberOfBundlesPerBay
                    End If
                Next j
                If iSwBn = 1 Then
                    i = Dataset.NumberOfBaysPerUnit
                End If
            Next i

        ElseIf sView = "ZY" Then

            ' The ZY view runs no loops and does not set mCurrentUnit or fXcSf1, so they keep
            ' whatever values were last stored. Only nozzle 1 is drawn, with sections 1 and 2.
            If sEqp = "NzI" Then
                sb_FNbox(Drawing, Dataset, "ZY", "NzI", 1, 1, Dataset.InletNozzleOutsideDiameter, lClNzIS)
                sb_FNbox(Drawing, Dataset, "ZY", "NzI", 2, 1, Dataset.InletNozzleFlangeDiameter, lClNzIS)
            End If

            ' This is a separate If rather than ElseIf, but sEqp can equal only one of the two
            ' strings, so at most one pair of calls runs.
            If sEqp = "NzO" Then
                sb_FNbox(Drawing, Dataset, "ZY", "NzO", 1, 1, Dataset.OutletNozzleOutsideDiameter, lClNzOS)
                sb_FNbox(Drawing, Dataset, "ZY", "NzO", 2, 1, Dataset.OutletNozzleFlangeDiameter, lClNzOS)
            End If

        End If

    End Sub

#End Region

End Module
