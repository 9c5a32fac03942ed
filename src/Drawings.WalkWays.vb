' Draws the access walkways of the unit in one of three views: "XY", "XZ" or "ZY". Each walkway is
' a filled platform slab; in the "XY" and "ZY" views it also gets railings and posts. In "XY" and
' "XZ" every bay is drawn at its own X origin, which is written into the shared fXcSf1. In "ZY" a
' single set is drawn from fZcSf1 and fYcSf1. All sizes and spacings come from Dataset, plus
' module-level offset arrays, spacings and post counts that must be filled before this is called.
' iWw chooses the groups: values below 2 draw header walkways, values above 0 draw bay and fan
' walkways, so 1 draws both. The fill brush is created first and deleted at the end; pens are
' picked per bay.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Windows
Imports System.Windows.Media
Imports Colors = System.Windows.Media.Colors
Imports ATVDrawUtils
Imports AspenTech.EDR.Drawings.Dataset
Imports AspenTech.EDR.Drawings.LineWeight
Imports AspenTech.EDR.Drawings.BoltRepresentation

Partial Module Drawings
  '--------------------------------------------------------------------------------------------------------------
  '--                                  COMMON VARIABLE USED IN THIS CLASS                                    --
  '--------------------------------------------------------------------------------------------------------------

  ' ---------------------------------------------  sb_MWalkWays  ------------------------------------------------
  Private Sub sb_MWalkWays(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object, ByRef iWw As Object)

    Dim baseX As Single
    Dim baseY As Single
    Dim posWidth As Single
    Dim i As Int16, k As Int16, m As Int16
    Dim hbrWw As Int32

    With Drawing

      ' The brush takes its colour from lClWw and stays selected for every filled box below, so it
      ' must exist before any DrawBoxFilled call.
      hbrWw = .BrushCreate(lClWw)

      .ObjectSelect(hbrWw)

      ' sView and iWw are late-bound Objects, compared here as a string and as numbers. Any other
      ' view name draws nothing, though the brush is still created and deleted.
      If sView = "XY" Then
        'Only draw the headerWalkways if iww passed in is less than 2
        If iWw < 2 And Dataset.DrawHeaderWalkways Then

          For i = 1 To Dataset.NumberOfBaysPerUnit

            ' When mSimplifyDrawing is set, bays 3 and 4 use the grey pen. The pen is chosen again
            ' for every bay, so the grey never carries over to the next bay.
            If mSimplifyDrawing And (i = 3 Or i = 4) Then
              .ObjectSelect(hdcPenGrey)
            Else
              .ObjectSelect(hdcPen1)
            End If

            ' The bay pitch is the bundle widths plus the gaps between bundles, less one trailing
            ' gap, plus the gap between bays. For example, 2 bundles of fXdSfW=1000 with a 50 gap
            ' and a 200 bay gap give 2*1050-50+200 = 2250, so bay 3 starts at OriginOffsetX+4500.
            fXcSf1 = (Dataset.OriginOffsetX) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
            ' The slab runs from the walkway level down by WalkwayThickness. The two rails that
            ' follow sit at half and full RailingHeight above that level.
            .DrawBoxFilled(fXcSf1 + fDfXcWwHdI(1), fYcSf1 + fDfYcWwHdI(1), fXcSf1 + fDfXcWwHdI(1) + fXdWwHd, fYcSf1 + fDfYcWwHdI(1) - Dataset.WalkwayThickness)
            .DrawLine(fXcSf1 + fDfXcWwHdI(1), fYcSf1 + fDfYcWwHdI(1) + (Dataset.RailingHeight / 2), fXcSf1 + fDfXcWwHdI(1) + fXdWwHd, fYcSf1 + fDfYcWwHdI(1) + (Dataset.RailingHeight / 2))
            .DrawLine(fXcSf1 + fDfXcWwHdI(1), fYcSf1 + fDfYcWwHdI(1) + Dataset.RailingHeight, fXcSf1 + fDfXcWwHdI(1) + fXdWwHd, fYcSf1 + fDfYcWwHdI(1) + Dataset.RailingHeight)

            baseX = fXcSf1 + fDfXcWwHdI(1)
            baseY = fYcSf1 + fDfYcWwHdI(1)
            posWidth = fXdWwHd / iNWrByHd

            ' The loop runs from 0 to iNWrByHd, so it draws iNWrByHd+1 posts with both ends
            ' included. With 4 segments over a length of 2000, posts fall every 500 at 0, 500, ...
            ' 2000.
            For k = 0 To iNWrByHd
              .DrawLine(baseX, baseY, baseX, baseY + Dataset.RailingHeight)
              baseX = baseX + posWidth
              baseY = fYcSf1 + fDfYcWwHdI(1)
            Next k

          Next i

        End If

        'Only draw the walkways when iww passed in is greater than 0
        If iWw > 0 And Dataset.DrawWalkwaysBetweenBays Then

          For i = 1 To Dataset.NumberOfBaysPerUnit

            If mSimplifyDrawing And (i = 3 Or i = 4) Then
              .ObjectSelect(hdcPenGrey)
            Else
              .ObjectSelect(hdcPen1)
            End If

            fXcSf1 = (Dataset.OriginOffsetX) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
            .DrawBoxFilled(fXcSf1 + fDfXcWwBy(1), fYcSf1 + fDfYcWwBy(1), fXcSf1 + fDfXcWwBy(1) + fXdWwBy, fYcSf1 + fDfYcWwBy(1) - Dataset.WalkwayThickness)
            .DrawLine(fXcSf1 + fDfXcWwBy(1), fYcSf1 + fDfYcWwBy(1) + (Dataset.RailingHeight / 2), fXcSf1 + fDfXcWwBy(1) + fXdWwBy, fYcSf1 + fDfYcWwBy(1) + (Dataset.RailingHeight / 2))
            .DrawLine(fXcSf1 + fDfXcWwBy(1), fYcSf1 + fDfYcWwBy(1) + Dataset.RailingHeight, fXcSf1 + fDfXcWwBy(1) + fXdWwBy, fYcSf1 + fDfYcWwBy(1) + Dataset.RailingHeight)

            baseX = fXcSf1 + fDfXcWwBy(1)
            baseY = fYcSf1 + fDfYcWwBy(1)
            ' The post row of a bay walkway is split into two sections: section 1 uses
            ' fXdWwByWr(1) and iNWrBy(1), and section 2 is drawn past the fan span.
            posWidth = fXdWwByWr(1)

            For k = 0 To iNWrBy(1)
              .DrawLine(baseX, baseY, baseX, baseY + Dataset.RailingHeight)
              baseX = baseX + posWidth
              baseY = fYcSf1 + fDfYcWwBy(1)
            Next k

            'Draw posts in same row but also under the FANS whenever user want to draw the FAN
            If Dataset.DrawWalkwaysUnderFans Then

              ' After the first loop, baseX is one spacing beyond the last post. Subtracting
              ' posWidth returns to that post, and adding FanWalkwayWidth skips over the fan
              ' walkway to start section 2.
              baseX = baseX - posWidth + Dataset.FanWalkwayWidth
              baseY = fYcSf1 + fDfYcWwBy(1)
              posWidth = fXdWwByWr(2)
              For k = 0 To iNWrBy(2)
                .DrawLine(baseX, baseY, baseX, baseY + Dataset.RailingHeight)
                baseX = baseX + posWidth
                baseY = fYcSf1 + fDfYcWwBy(1)
              Next k

              'Draw walkways posts under Fan
              m = Int(Dataset.FanWalkwayWidth / Dataset.MaxRailingPostSpacing) + 1
              ' m is the number of equal gaps needed to keep the spacing within
              ' MaxRailingPostSpacing. For width 3000 and spacing 1200, Int(2.5)+1 = 3, giving
              ' gaps of 1000. If m is 1 the width fits under one spacing and no extra posts are
              ' drawn.
              If m > 1 Then
                posWidth = Dataset.FanWalkwayWidth / m
                ' The posts start one gap in from the fan walkway start and run m times, ending at
                ' the far end; the start edge gets no post here. With the example above, posts
                ' land at 1000, 2000 and 3000.
                baseX = fXcSf1 + fDfXcWwFa(1) + posWidth
                baseY = fYcSf1 + fDfYcWwFa(1)
                For k = 1 To m
                  .DrawLine(baseX, baseY, baseX, baseY + Dataset.RailingHeight)
                  baseX = baseX + posWidth
                  baseY = fYcSf1 + fDfYcWwFa(1)
                Next k
              End If
            End If

          Next i

        End If

        'Case which draws Walkways under Fan only
        If iWw > 0 And Not Dataset.DrawWalkwaysBetweenBays And Dataset.DrawWalkwaysUnderFans Then
          ' This pass covers fan walkways on their own; the between-bays pass above already
          ' handles fans when both flags are set. Its platform spans FanWalkwayWidth from fan
          ' corner 1.
          For i = 1 To Dataset.NumberOfBaysPerUnit
            If mSimplifyDrawing And (i = 3 Or i = 4) Then
              .ObjectSelect(hdcPenGrey)
            Else
              .ObjectSelect(hdcPen1)
            End If
            fXcSf1 = (Dataset.OriginOffsetX) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
            .DrawBoxFilled(fXcSf1 + fDfXcWwFa(1), fYcSf1 + fDfYcWwFa(1), fXcSf1 + fDfXcWwFa(1) + Dataset.FanWalkwayWidth, fYcSf1 + fDfYcWwFa(1) - Dataset.WalkwayThickness)
            .DrawLine(fXcSf1 + fDfXcWwFa(1), fYcSf1 + fDfYcWwFa(1) + (Dataset.RailingHeight / 2), fXcSf1 + fDfXcWwFa(1) + Dataset.FanWalkwayWidth, fYcSf1 + fDfYcWwFa(1) + (Dataset.RailingHeight / 2))
            .DrawLine(fXcSf1 + fDfXcWwFa(1), fYcSf1 + fDfYcWwFa(1) + Dataset.RailingHeight, fXcSf1 + fDfXcWwFa(1) + Dataset.FanWalkwayWidth, fYcSf1 + fDfYcWwFa(1) + Dataset.RailingHeight)

            baseX = fXcSf1 + fDfXcWwFa(1)
            baseY = fYcSf1 + fDfYcWwFa(1)
            ' Unlike the fan posts drawn with the bay walkways, this loop runs from 0 to m, so
            ' both ends get a post. Width 3000 with spacing 1200 gives posts at 0, 1000, 2000 and
            ' 3000.
            m = Int(Dataset.FanWalkwayWidth / Dataset.MaxRailingPostSpacing) + 1
            posWidth = Dataset.FanWalkwayWidth / m

            For k = 0 To m
              .DrawLine(baseX, baseY, baseX, baseY + Dataset.RailingHeight)
              baseX = baseX + posWidth
              baseY = fYcSf1 + fDfYcWwFa(1)
            Next k

          Next i
        End If

      ElseIf sView = "XZ" Then
        'Only draw the headerwalkways when the iww passed in is less than 2
        If iWw < 2 And Dataset.DrawHeaderWalkways Then

          For i = 1 To Dataset.NumberOfBaysPerUnit

            If mSimplifyDrawing And (i = 3 Or i = 4) Then
              .ObjectSelect(hdcPenGrey)
            Else
              .ObjectSelect(hdcPen1)
            End If

            fXcSf1 = (Dataset.OriginOffsetX) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
            ' Each bay gets two header platforms, inner and outer, each HeaderWalkwayWidth deep in
            ' Z. This view draws no railings.
            .DrawBoxFilled(fXcSf1 + fDfXcWwHdI(1), fZcSf1 + fDfZcWwHdI(1), fXcSf1 + fDfXcWwHdI(1) + fXdWwHd, fZcSf1 + fDfZcWwHdI(1) + Dataset.HeaderWalkwayWidth)
            .DrawBoxFilled(fXcSf1 + fDfXcWwHdO(1), fZcSf1 + fDfZcWwHdO(1), fXcSf1 + fDfXcWwHdO(1) + fXdWwHd, fZcSf1 + fDfZcWwHdO(1) + Dataset.HeaderWalkwayWidth)

          Next i

        End If

        'Only draw the walkways when the iww passed in is greater than 0
        If iWw > 0 And Dataset.DrawWalkwaysBetweenBays And Not Dataset.DrawWalkwaysUnderFans Then
          For i = 1 To Dataset.NumberOfBaysPerUnit

            If mSimplifyDrawing And (i = 3 Or i = 4) Then
              .ObjectSelect(hdcPenGrey)
            Else
              .ObjectSelect(hdcPen1)
            End If

            fXcSf1 = (Dataset.OriginOffsetX) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
            .DrawBox(fXcSf1 + fDfXcWwBy(1), fZcSf1 + fDfZcWwBy(1), fXcSf1 + fDfXcWwBy(1) + fXdWwBy, fZcSf1 + fDfZcWwBy(1) + Dataset.BayWalkwayWidth)
          Next i
        End If
        If iWw > 0 And Not Dataset.DrawWalkwaysBetweenBays And Dataset.DrawWalkwaysUnderFans Then
          For i = 1 To Dataset.NumberOfBaysPerUnit

            If mSimplifyDrawing And (i = 3 Or i = 4) Then
              .ObjectSelect(hdcPenGrey)
            Else
              .ObjectSelect(hdcPen1)
            End If

            fXcSf1 = (Dataset.OriginOffsetX) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
            ' The fan outline uses corner 4 of the fan offsets as the opposite corner instead of
            ' adding a width.
            .DrawBox(fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwFa(1), fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwFa(4))
          Next i
        End If
        If iWw > 0 And Dataset.DrawWalkwaysBetweenBays And Dataset.DrawWalkwaysUnderFans Then

          For i = 1 To Dataset.NumberOfBaysPerUnit

            ' With both walkway kinds present, the outline is traced as twelve segments that join
            ' the bay and fan corner offsets. Grey solid lines are used for simplified bays 3 and
            ' 4, dashed lines for the rest. Both branches must keep the same twelve segments so
            ' the shapes match.
            fXcSf1 = (Dataset.OriginOffsetX) + (i - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)

            If mSimplifyDrawing And (i = 3 Or i = 4) Then
              .ObjectSelect(hdcPenGrey)

              ' The first six segments run from the bay corners to the fan corners and close the
              ' bay end. The last six trace the fan side from its corners back to the bay Z
              ' levels.
              .DrawLine(fXcSf1 + fDfXcWwBy(1), fZcSf1 + fDfZcWwBy(1), fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwBy(1))
              .DrawLine(fXcSf1 + fDfXcWwBy(1), fZcSf1 + fDfZcWwBy(3), fXcSf1 + fDfXcWwFa(3), fZcSf1 + fDfZcWwBy(3))
              .DrawLine(fXcSf1 + fDfXcWwBy(1), fZcSf1 + fDfZcWwBy(1), fXcSf1 + fDfXcWwBy(3), fZcSf1 + fDfZcWwBy(3))
              .DrawLine(fXcSf1 + fDfXcWwFa(2), fZcSf1 + fDfZcWwBy(2), fXcSf1 + fDfXcWwBy(2), fZcSf1 + fDfZcWwBy(2))
              .DrawLine(fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwBy(4), fXcSf1 + fDfXcWwBy(4), fZcSf1 + fDfZcWwBy(4))
              .DrawLine(fXcSf1 + fDfXcWwBy(2), fZcSf1 + fDfZcWwBy(2), fXcSf1 + fDfXcWwBy(4), fZcSf1 + fDfZcWwBy(4))

              .DrawLine(fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwFa(1), fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwBy(1))
              .DrawLine(fXcSf1 + fDfXcWwFa(2), fZcSf1 + fDfZcWwFa(2), fXcSf1 + fDfXcWwFa(2), fZcSf1 + fDfZcWwBy(2))
              .DrawLine(fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwFa(1), fXcSf1 + fDfXcWwFa(2), fZcSf1 + fDfZcWwFa(2))
              .DrawLine(fXcSf1 + fDfXcWwFa(3), fZcSf1 + fDfZcWwBy(3), fXcSf1 + fDfXcWwFa(3), fZcSf1 + fDfZcWwFa(3))
              .DrawLine(fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwBy(4), fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwFa(4))
              .DrawLine(fXcSf1 + fDfXcWwFa(3), fZcSf1 + fDfZcWwFa(3), fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwFa(4))
            Else
              .ObjectSelect(hdcPen1)
              .DashLine(fXcSf1 + fDfXcWwBy(1), fZcSf1 + fDfZcWwBy(1), fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwBy(1))
              .DashLine(fXcSf1 + fDfXcWwBy(1), fZcSf1 + fDfZcWwBy(3), fXcSf1 + fDfXcWwFa(3), fZcSf1 + fDfZcWwBy(3))
              .DashLine(fXcSf1 + fDfXcWwBy(1), fZcSf1 + fDfZcWwBy(1), fXcSf1 + fDfXcWwBy(3), fZcSf1 + fDfZcWwBy(3))
              .DashLine(fXcSf1 + fDfXcWwFa(2), fZcSf1 + fDfZcWwBy(2), fXcSf1 + fDfXcWwBy(2), fZcSf1 + fDfZcWwBy(2))
              .DashLine(fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwBy(4), fXcSf1 + fDfXcWwBy(4), fZcSf1 + fDfZcWwBy(4))
              .DashLine(fXcSf1 + fDfXcWwBy(2), fZcSf1 + fDfZcWwBy(2), fXcSf1 + fDfXcWwBy(4), fZcSf1 + fDfZcWwBy(4))

              .DashLine(fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwFa(1), fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwBy(1))
              .DashLine(fXcSf1 + fDfXcWwFa(2), fZcSf1 + fDfZcWwFa(2), fXcSf1 + fDfXcWwFa(2), fZcSf1 + fDfZcWwBy(2))
              .DashLine(fXcSf1 + fDfXcWwFa(1), fZcSf1 + fDfZcWwFa(1), fXcSf1 + fDfXcWwFa(2), fZcSf1 + fDfZcWwFa(2))
              .DashLine(fXcSf1 + fDfXcWwFa(3), fZcSf1 + fDfZcWwBy(3), fXcSf1 + fDfXcWwFa(3), fZcSf1 + fDfZcWwFa(3))
              .DashLine(fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwBy(4), fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwFa(4))
              .DashLine(fXcSf1 + fDfXcWwFa(3), fZcSf1 + fDfZcWwFa(3), fXcSf1 + fDfXcWwFa(4), fZcSf1 + fDfZcWwFa(4))
            End If

          Next i
        End If

      ElseIf sView = "ZY" Then
        'Only draw the header walkways if the iWw is less than 2
        If iWw < 2 And Dataset.DrawHeaderWalkways Then

          ' The ZY view is drawn once for the cross-section, with no loop over bays, and it does
          ' not change fXcSf1. The inner header gets a full-height post at corner 2 and a
          ' half-height post at corner 4.
          .DrawBoxFilled(fZcSf1 + fDfZcWwHdI(2), fYcSf1 + fDfYcWwHdI(2), fZcSf1 + fDfZcWwHdI(2) + Dataset.HeaderWalkwayWidth, fYcSf1 + fDfYcWwHdI(2) - Dataset.WalkwayThickness)
          .DrawLine(fZcSf1 + fDfZcWwHdI(2), fYcSf1 + fDfYcWwHdI(2), fZcSf1 + fDfZcWwHdI(2), fYcSf1 + fDfYcWwHdI(2) + Dataset.RailingHeight)
          .DrawLine(fZcSf1 + fDfZcWwHdI(4), fYcSf1 + fDfYcWwHdI(4), fZcSf1 + fDfZcWwHdI(4), fYcSf1 + fDfYcWwHdI(4) + Dataset.RailingHeight / 2)

          .DrawBoxFilled(fZcSf1 + fDfZcWwHdO(2), fYcSf1 + fDfYcWwHdO(2), fZcSf1 + fDfZcWwHdO(2) + Dataset.HeaderWalkwayWidth, fYcSf1 + fDfYcWwHdO(2) - Dataset.WalkwayThickness)
          ' The outer header mirrors the inner one: half-height post at corner 2, full-height post
          ' at corner 4.
          .DrawLine(fZcSf1 + fDfZcWwHdO(2), fYcSf1 + fDfYcWwHdO(2), fZcSf1 + fDfZcWwHdO(2), fYcSf1 + fDfYcWwHdO(2) + Dataset.RailingHeight / 2)
          .DrawLine(fZcSf1 + fDfZcWwHdO(4), fYcSf1 + fDfYcWwHdO(4), fZcSf1 + fDfZcWwHdO(4), fYcSf1 + fDfYcWwHdO(4) + Dataset.RailingHeight)

        End If

        'Only draw the walkways when the iww passed in is greater than 0
        If iWw > 0 And Dataset.DrawWalkwaysBetweenBays Then

          ' The bay walkway shows its slab and one full-height post at each of corners 2 and 4,
          ' with no rails between them.
          .DrawBoxFilled(fZcSf1 + fDfZcWwBy(2), fYcSf1 + fDfYcWwBy(2), fZcSf1 + fDfZcWwBy(2) + Dataset.BayWalkwayWidth, fYcSf1 + fDfYcWwBy(2) - Dataset.WalkwayThickness)

          .DrawLine(fZcSf1 + fDfZcWwBy(2), fYcSf1 + fDfYcWwBy(2), fZcSf1 + fDfZcWwBy(2), fYcSf1 + fDfYcWwBy(2) + Dataset.RailingHeight)
          .DrawLine(fZcSf1 + fDfZcWwBy(4), fYcSf1 + fDfYcWwBy(4), fZcSf1 + fDfZcWwBy(4), fYcSf1 + fDfYcWwBy(4) + Dataset.RailingHeight)

        End If

        If iWw > 0 And Dataset.DrawWalkwaysUnderFans Then
          ' The fan slab runs from fan corner 2 to corner 4. The rails span
          ' fZdWwFaWr(1)*iNWrFa(1), which is the length of the first post section, not the whole
          ' slab.
          .DrawBoxFilled(fZcSf1 + fDfZcWwFa(2), fYcSf1 + fDfYcWwFa(2), fZcSf1 + fDfZcWwFa(4), fYcSf1 + fDfYcWwFa(4) - Dataset.WalkwayThickness)

          .DrawLine(fZcSf1 + fDfZcWwFa(2), fYcSf1 + fDfYcWwFa(2) + Dataset.RailingHeight / 2, fZcSf1 + fDfZcWwFa(2) + fZdWwFaWr(1) * iNWrFa(1), fYcSf1 + fDfYcWwFa(2) + Dataset.RailingHeight / 2)
          .DrawLine(fZcSf1 + fDfZcWwFa(2), fYcSf1 + fDfYcWwFa(2) + Dataset.RailingHeight, fZcSf1 + fDfZcWwFa(2) + fZdWwFaWr(1) * iNWrFa(1), fYcSf1 + fDfYcWwFa(2) + Dataset.RailingHeight)

          baseX = fZcSf1 + fDfZcWwFa(1)
          baseY = fYcSf1 + fDfYcWwFa(1)
          posWidth = fZdWwFaWr(1)

          ' The loop from 0 to iNWrFa(1) draws iNWrFa(1)+1 posts from fan corner 1, spaced
          ' fZdWwFaWr(1) apart.
          For k = 0 To iNWrFa(1)
            .DrawLine(baseX, baseY, baseX, baseY + Dataset.RailingHeight)
            baseX = baseX + posWidth
            baseY = fYcSf1 + fDfYcWwFa(1)
          Next k

          ' The second post section and the far rails are drawn only when bay walkways are also
          ' shown, because they continue past the bay walkway width.
          If Dataset.DrawWalkwaysBetweenBays Then
            'Calculate the new post location In row 1 when the FAN walkways 
            'are wider than the bay walkways.
            baseX = baseX - posWidth + Dataset.BayWalkwayWidth
            baseY = fYcSf1 + fDfYcWwFa(1)
            ' The second section uses its own spacing and count, fZdWwFaWr(2) and iNWrFa(2), which
            ' are independent of section 1.
            posWidth = fZdWwFaWr(2)
            'Draw posts under in row 1 Fan
            For k = 0 To iNWrFa(2)
              .DrawLine(baseX, baseY, baseX, baseY + Dataset.RailingHeight)
              baseX = baseX + posWidth
              baseY = fYcSf1 + fDfYcWwFa(1)
            Next k

            ' These rails run from bay corner 4 to fan corner 4, covering the part of the fan
            ' walkway beyond the bay walkway.
            .DrawLine(fZcSf1 + fDfZcWwBy(4), fYcSf1 + fDfYcWwFa(4) + Dataset.RailingHeight / 2, fZcSf1 + fDfZcWwFa(4), fYcSf1 + fDfYcWwFa(4) + Dataset.RailingHeight / 2)
            .DrawLine(fZcSf1 + fDfZcWwBy(4), fYcSf1 + fDfYcWwFa(4) + Dataset.RailingHeight, fZcSf1 + fDfZcWwFa(4), fYcSf1 + fDfYcWwFa(4) + Dataset.RailingHeight)
          End If
        End If
      End If

      ' Only the brush created here is deleted; the pens hdcPen1 and hdcPenGrey are selected but
      ' not created or deleted here.
      .ObjectDelete(hbrWw)

    End With

  End Sub

End Module
