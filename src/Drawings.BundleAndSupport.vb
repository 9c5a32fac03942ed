' Draws the bundle boxes and support beams of a unit for one view at a time, chosen by the sView
' string ("XY", "XZ", "ZX" or "ZY"). sb_MBundle walks bays and bundles, places each bundle along X
' from the Dataset spacings, and passes each part to sb_Fbox with an index pair and colour picked
' from the tilt angles fAnTu1 and fAnSf. sb_MSupport draws each beam as a four-corner polygon. It
' builds the corners by adding the fDfXcLg, fDfYcLg and fDfZcLg offset tables to the origins
' fXcSf1, fYcSf1 and fZcSf1. Both routines write the module-level fXcSf1, and sb_MSupport also
' reuses the module-level fXc and fYc arrays as polygon buffers.
Imports System.Linq
Imports System.Windows
Imports System.Windows.Media
Imports ATVDrawUtils
Imports AspenTech.EDR.Drawing

Partial Module Drawings
    ' Private Declarations for Metafile Drawing

    ' **************************************
    ' ********* Bundle Main Parts *********
    ' **************************************

    Private Sub sb_MBundle(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object)
        ' Draws the Bnd and Sf parts of each bundle through sb_Fbox. The XY and XZ views loop over
        ' bays and bundles, while ZX and ZY draw a single set.
        Dim iI As Short
        Dim iJ As Short

        Dim dbPi As Single

        ' This is the 22/7 approximation of pi, used only to turn the 0.1 degree tolerance into
        ' radians: 0.1 * 3.142857 / 180 ≈ 0.001746. Any tilt angle inside plus or minus that value
        ' is drawn as level.
        dbPi = 3.142857F

        ' Loops through XY and XZ view only ****************

        If sView = "XY" Then

            ' ******* Units ID *******
            For iI = 1 To Dataset.NumberOfBaysPerUnit
                ' Records the current bay index in module-level state before its bundles are
                ' drawn.
                mCurrentUnit = iI

                ' Bundles X positions
                For iJ = 1 To Dataset.NumberOfBundlesPerBay
                    ' The bundle X origin is module-level state. Bay pitch is N*(W + c) - c + B.
                    ' For example, with offset 0, fXdSfW 2, clearance c 0.5, bay gap B 1 and 3
                    ' bundles, the pitch is 8. So bay 2, bundle 2 sits at 0 + 1*2.5 + 1*8 = 10.5.
                    fXcSf1 = Dataset.OriginOffsetX + (iJ - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + (iI - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)

                    ' Bundle Left
                    If fAnTu1 < -0.1 * dbPi / 180 Then
                        ' Upright 1(Lifted, Pitch up)
                        sb_Fbox(Drawing, Dataset, "XY", "Bnd", 1, 6, lClBnS)
                        ' A tilted bundle gets a second sb_Fbox call after the common 1..6 call,
                        ' so it is drawn on top of it. The lifted case uses 1, 4 with lClBnL and
                        ' the dropped case uses 5, 8 with lClBnU.
                        sb_Fbox(Drawing, Dataset, "XY", "Bnd", 1, 4, lClBnL)
                    ElseIf fAnTu1 > 0.1 * dbPi / 180 Then
                        ' Upright 2(Dropped, Pitch Down)
                        sb_Fbox(Drawing, Dataset, "XY", "Bnd", 1, 6, lClBnS)
                        sb_Fbox(Drawing, Dataset, "XY", "Bnd", 5, 8, lClBnU)
                    Else
                        ' Upright 3(Level)
                        sb_Fbox(Drawing, Dataset, "XY", "Bnd", 1, 6, lClBnS)
                    End If

                    ' Soot Blowers
                    If fAnSf < -0.1 * dbPi / 180 Then
                        ' Lifted, Pitch down
                        sb_Fbox(Drawing, Dataset, "XY", "Sf", 1, 6, lClBnS)
                        ' The Sf part uses the same thresholds but tests its own angle fAnSf,
                        ' independently of fAnTu1.
                        sb_Fbox(Drawing, Dataset, "XY", "Sf", 1, 4, lClBnL)
                    ElseIf fAnSf > 0.1 * dbPi / 180 Then
                        ' Dropped, Pitch Up
                        sb_Fbox(Drawing, Dataset, "XY", "Sf", 1, 6, lClBnS)
                        sb_Fbox(Drawing, Dataset, "XY", "Sf", 5, 8, lClBnU)
                    Else
                        ' Level
                        sb_Fbox(Drawing, Dataset, "XY", "Sf", 1, 6, lClBnS)
                    End If

                    ' *** Only draw First Bundle for Each Bay If Similar.. If Shared Supports only draw first bay if all similar
                    If iSwBn = 1 Then
                        ' Setting the loop variable to its upper bound makes Next step past it. So
                        ' with iSwBn = 1, only the first bundle of the bay is drawn.
                        iJ = Dataset.NumberOfBundlesPerBay
                    End If
                Next iJ

                ' *** Only draw First Bay If Similar....
                If iSwBn = 1 Then
                    ' The same trick on the bay loop means that with iSwBn = 1 only bay 1, bundle
                    ' 1 is drawn.
                    iI = Dataset.NumberOfBaysPerUnit
                End If
            Next iI

        Else

            ' Unlike XY, every XZ case first draws 5, 8 in lClBnU, and the tilted cases add an
            ' lClBnS box. The dropped case uses 3, 8 instead of 1, 6.
            If sView = "XZ" Then
                'less lifted/dropped conditions, if bundle is dropped end should be lower than start and vice versa. FB-2707
                For iI = 1 To Dataset.NumberOfBaysPerUnit
                    mCurrentUnit = iI
                    ' Bundles X positions
                    For iJ = 1 To Dataset.NumberOfBundlesPerBay

                        fXcSf1 = Dataset.OriginOffsetX + (iJ - 1) * (fXdSfW + Dataset.BundleToBundleClearance) + (iI - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)

                        ' upwind part of bundle
                        ' Bundle Left
                        If fAnTu1 < -0.1 * dbPi / 180 Then
                            ' Upright 1(Lifted, Pitch up)
                            sb_Fbox(Drawing, Dataset, "XZ", "Bnd", 5, 8, lClBnU)
                            sb_Fbox(Drawing, Dataset, "XZ", "Bnd", 1, 6, lClBnS)
                        ElseIf fAnTu1 > 0.1 * dbPi / 180 Then
                            ' Upright 2(Dropped, Pitch Down)
                            sb_Fbox(Drawing, Dataset, "XZ", "Bnd", 5, 8, lClBnU)
                            sb_Fbox(Drawing, Dataset, "XZ", "Bnd", 3, 8, lClBnS)
                        Else
                            ' Upright 3(Level)
                            sb_Fbox(Drawing, Dataset, "XZ", "Bnd", 5, 8, lClBnU)
                        End If

                        ' Soot Blowers

                        If fAnSf < -0.1 * dbPi / 180 Then
                            ' Lifted, Pitch down
                            sb_Fbox(Drawing, Dataset, "XZ", "Sf", 5, 8, lClBnU)
                            sb_Fbox(Drawing, Dataset, "XZ", "Sf", 1, 6, lClBnS)
                        ElseIf fAnSf > 0.1 * dbPi / 180 Then
                            ' Dropped, Pitch Up
                            sb_Fbox(Drawing, Dataset, "XZ", "Sf", 5, 8, lClBnU)
                            sb_Fbox(Drawing, Dataset, "XZ", "Sf", 3, 8, lClBnS)
                        Else
                            ' Level
                            sb_Fbox(Drawing, Dataset, "XZ", "Sf", 5, 8, lClBnU)
                        End If


                        If iSwBn = 1 Then
                            iJ = Dataset.NumberOfBundlesPerBay
                        End If
                    Next iJ

                    ' *** Only draw First Bay If Similar....
                    If iSwBn = 1 Then
                        iI = Dataset.NumberOfBaysPerUnit
                    End If
                Next iI
            Else
                ' The ZX view draws one bundle only, placed at the unit origin with no bay or
                ' bundle offset and no tilt cases.
                If sView = "ZX" Then
                    'Only draw beam from X
                    ' ******* Units ID *******
                    fXcSf1 = Dataset.OriginOffsetX
                    ' Bundles X positions
                    sb_Fbox(Drawing, Dataset, "ZX", "Bnd", 5, 8, lClBnU)
                    sb_Fbox(Drawing, Dataset, "ZX", "Sf", 5, 8, lClBnU)
                Else
                    If sView = "ZY" Then

                        ' The ZY view draws the Sf part before the bundle, with no loop and no
                        ' tilt cases.
                        sb_Fbox(Drawing, Dataset, "ZY", "Sf", 2, 8, lClBnS)
                        sb_Fbox(Drawing, Dataset, "ZY", "Bnd", 2, 8, lClBnS)
                    End If
                End If
            End If

        End If
    End Sub

    ' ****************************************
    ' ********* Bundle Support Beams *********
    ' ****************************************

    Private Sub sb_MSupport(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object)

        ' Holds the previous bay's X origin in the shared-supports branch. It is read only for
        ' bays after the first, once the end of the previous pass has set it.
        Dim fXcSf1L As Single
        Dim iIBay As Short
        Dim iI As Short

        ' Select Grey (if SimplifyDrawing) Or Black Pen
        Dim lLegBrush = Drawing.BrushCreate(lClLg)
        ' The leg brush stays selected for every polygon below and is deleted at the end. The pens
        ' are module-level handles and are only selected here.
        Drawing.ObjectSelect(lLegBrush)

        If sView = "XY" Then
            ' With separate supports, each bay gets its own two beams (iI = 1 and 2), so N bays
            ' give 2N polygons.
            If Not Dataset.SharedSupports Then
                For iIBay = 1 To Dataset.NumberOfBaysPerUnit

                    ' When mSimplifyDrawing is set, bays 3 and 4 are outlined with the grey pen;
                    ' every other bay uses hdcPen1.
                    If mSimplifyDrawing And (iIBay = 3 Or iIBay = 4) Then
                        Drawing.ObjectSelect(hdcPenGrey)
                    Else
                        Drawing.ObjectSelect(hdcPen1)
                    End If

                    ' This is the X origin of the bay's first bundle, the same formula as in
                    ' sb_MBundle with iJ = 1.
                    fXcSf1 = Dataset.OriginOffsetX + (iIBay - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)

                    For iI = 1 To 2 ' Main and Secondary Beams

                        ' The corners come from offset-table rows 1, 5, 6 and 2, in that order, so
                        ' the points trace the outline. Column iI selects the beam.
                        fXc(0) = fXcSf1 + fDfXcLg(1, iI)
                        fYc(0) = fYcSf1 + fDfYcLg(1, iI)

                        fXc(1) = fXcSf1 + fDfXcLg(5, iI)
                        fYc(1) = fYcSf1 + fDfYcLg(5, iI)

                        fXc(2) = fXcSf1 + fDfXcLg(6, iI)
                        fYc(2) = fYcSf1 + fDfYcLg(6, iI)

                        fXc(3) = fXcSf1 + fDfXcLg(2, iI)
                        fYc(3) = fYcSf1 + fDfYcLg(2, iI)

                        ' DrawPolygon reads the first four entries of the shared fXc and fYc
                        ' buffers filled just above.
                        Drawing.DrawPolygon(4, fXc, fYc)

                    Next iI
                Next iIBay
            Else
                ' *** Shared Supports....
                For iIBay = 1 To Dataset.NumberOfBaysPerUnit

                    If mSimplifyDrawing And (iIBay = 3 Or iIBay = 4) Then
                        Drawing.ObjectSelect(hdcPenGrey)
                    Else
                        Drawing.ObjectSelect(hdcPen1)
                    End If

                    fXcSf1 = Dataset.OriginOffsetX + (iIBay - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)

                    ' With shared supports, N bays give N + 1 beams. Bay 1 adds its first beam,
                    ' each later bay adds one beam between it and the previous bay, and the last
                    ' bay adds its closing beam. With a single bay, both the first and last blocks
                    ' run.
                    If iIBay = 1 Then

                        fXc(0) = fXcSf1 + fDfXcLg(1, 1)
                        fYc(0) = fYcSf1 + fDfYcLg(1, 1)

                        fXc(1) = fXcSf1 + fDfXcLg(5, 1)
                        fYc(1) = fYcSf1 + fDfYcLg(5, 1)

                        fXc(2) = fXcSf1 + fDfXcLg(6, 1)
                        fYc(2) = fYcSf1 + fDfYcLg(6, 1)

                        fXc(3) = fXcSf1 + fDfXcLg(2, 1)
                        fYc(3) = fYcSf1 + fDfYcLg(2, 1)

                        Drawing.DrawPolygon(4, fXc, fYc)

                    End If

                    ' The shared beam's X is the mean of the previous bay's beam 2 and this bay's
                    ' beam 1. For example, previous origin 0 with fDfXcLg(1,2) = 8 and this origin
                    ' 10 with fDfXcLg(1,1) = 1 give (0 + 8 + 10 + 1) / 2 = 9.5. Y uses only this
                    ' bay's beam-1 offsets.
                    If iIBay > 1 Then
                        '*** Shared Support

                        fXc(0) = (fXcSf1L + fDfXcLg(1, 2) + fXcSf1 + fDfXcLg(1, 1)) / 2
                        fYc(0) = fYcSf1 + fDfYcLg(1, 1)

                        fXc(1) = (fXcSf1L + fDfXcLg(5, 2) + fXcSf1 + fDfXcLg(5, 1)) / 2
                        fYc(1) = fYcSf1 + fDfYcLg(5, 1)

                        fXc(2) = (fXcSf1L + fDfXcLg(6, 2) + fXcSf1 + fDfXcLg(6, 1)) / 2
                        fYc(2) = fYcSf1 + fDfYcLg(6, 1)

                        fXc(3) = (fXcSf1L + fDfXcLg(2, 2) + fXcSf1 + fDfXcLg(2, 1)) / 2
                        fYc(3) = fYcSf1 + fDfYcLg(2, 1)

                        Drawing.DrawPolygon(4, fXc, fYc)

                    End If

                    ''*** Last Support
                    If iIBay = Dataset.NumberOfBaysPerUnit Then

                        fXc(0) = fXcSf1 + fDfXcLg(1, 2)
                        fYc(0) = fYcSf1 + fDfYcLg(1, 2)

                        fXc(1) = fXcSf1 + fDfXcLg(5, 2)
                        fYc(1) = fYcSf1 + fDfYcLg(5, 2)

                        fXc(2) = fXcSf1 + fDfXcLg(6, 2)
                        fYc(2) = fYcSf1 + fDfYcLg(6, 2)

                        fXc(3) = fXcSf1 + fDfXcLg(2, 2)
                        fYc(3) = fYcSf1 + fDfYcLg(2, 2)

                        Drawing.DrawPolygon(4, fXc, fYc)

                    End If

                    ' This must stay after the drawing blocks, so that the next bay reads this
                    ' bay's origin as the previous one.
                    fXcSf1L = fXcSf1

                Next iIBay

            End If
        Else

            ' In the ZY side view the horizontal drawing axis takes Z (fZcSf1 + fDfZcLg). The legs
            ' are spaced evenly between column 2 and column 4 of the offset tables.
            If sView = "ZY" Then

                ' Side View: Plot all points

                For iI = 1 To Dataset.NumberOfSupportLegs

                    ' This is linear interpolation with t = (iI - 1) / (NumberOfSupportLegs - 1).
                    ' For 3 legs t is 0, 0.5 and 1, so the first and last legs sit exactly on
                    ' columns 2 and 4. The corners come from rows 2, 6, 8 and 4.
                    fXc(0) = fZcSf1 + fDfZcLg(2, 2) + (fDfZcLg(2, 4) - fDfZcLg(2, 2)) * (iI - 1) / (Dataset.NumberOfSupportLegs - 1)
                    fYc(0) = fYcSf1 + fDfYcLg(2, 2) + (fDfYcLg(2, 4) - fDfYcLg(2, 2)) * (iI - 1) / (Dataset.NumberOfSupportLegs - 1)

                    fXc(1) = fZcSf1 + fDfZcLg(6, 2) + (fDfZcLg(6, 4) - fDfZcLg(6, 2)) * (iI - 1) / (Dataset.NumberOfSupportLegs - 1)
                    fYc(1) = fYcSf1 + fDfYcLg(6, 2) + (fDfYcLg(6, 4) - fDfYcLg(6, 2)) * (iI - 1) / (Dataset.NumberOfSupportLegs - 1)

                    fXc(2) = fZcSf1 + fDfZcLg(8, 2) + (fDfZcLg(8, 4) - fDfZcLg(8, 2)) * (iI - 1) / (Dataset.NumberOfSupportLegs - 1)
                    fYc(2) = fYcSf1 + fDfYcLg(8, 2) + (fDfYcLg(8, 4) - fDfYcLg(8, 2)) * (iI - 1) / (Dataset.NumberOfSupportLegs - 1)

                    fXc(3) = fZcSf1 + fDfZcLg(4, 2) + (fDfZcLg(4, 4) - fDfZcLg(4, 2)) * (iI - 1) / (Dataset.NumberOfSupportLegs - 1)
                    fYc(3) = fYcSf1 + fDfYcLg(4, 2) + (fDfYcLg(4, 4) - fDfYcLg(4, 2)) * (iI - 1) / (Dataset.NumberOfSupportLegs - 1)

                    Drawing.DrawPolygon(4, fXc, fYc)

                Next iI


            End If
        End If

        ' Frees the brush created at the start. The XZ and ZX views draw no supports but still
        ' create and free it.
        Drawing.ObjectDelete(lLegBrush)
    End Sub

End Module
