' Draws one equipment block as a box in one of four projected views. The caller passes a view
' code, an equipment code and two indices into module-level offset tables. Each corner is a shared
' origin (fXcSf1, fYcSf1 or fZcSf1) plus the offset stored at that index. A brush built from the
' given colour and one of two module pens are selected before drawing, and only the brush is
' deleted afterwards. The XY, XZ and ZX views draw axis-aligned boxes, while the ZY view writes
' four corners into the shared fXc/fYc arrays and draws a quadrilateral through them.
Option Strict Off
Option Explicit On

Partial Module Drawings
    '---------------------------------------------------------------------------------------
    ' Module    : Drawings
    ' Desc      : Module with Sub and Functions to draw equipment
    '---------------------------------------------------------------------------------------

#Region "Local"
    '---------------------------------------------------------------------------------------
    ' Procedure : sb_Fbox
    ' DateTime  : 01/13/2010
    ' Purpose   : Draws the boxes used for individual helical Fins blocks.
    '---------------------------------------------------------------------------------------
    '
    Private Sub sb_Fbox(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object, ByRef sEqp As Object, ByRef i1 As Object, ByRef i2 As Object, ByRef lCl As Integer)
        ' i1 and i2 pick the two opposite corners in whichever offset table the equipment code
        ' selects, and lCl is the fill colour. The view and equipment parameters are Objects
        ' compared late-bound against string codes, which Option Strict Off permits.
        Dim l_hBrush As Integer
        Dim hPen As Integer

        With Drawing
            ' A new brush is made on every call and released at the end of the With block, so
            ' every path through the Select must reach that release.
            l_hBrush = .BrushCreate(lCl)

            ' The grey pen is used only when simplified drawing is on and the unit is ENGLISH_B or
            ' METRIC_B. Every other combination uses hdcPen2.
            If mSimplifyDrawing And (mCurrentUnit = UnitsOfMeasure.ENGLISH_B Or mCurrentUnit = UnitsOfMeasure.METRIC_B) Then
                hPen = hdcPenGrey
            Else
                hPen = hdcPen2
            End If

            ' The drawing calls below use whichever brush and pen are currently selected, so both
            ' must be selected before the Select runs.
            .ObjectSelect(l_hBrush)
            .ObjectSelect(hPen)

            ' An unknown view code, or an equipment code with no branch in that view, draws
            ' nothing, but the brush is still created and deleted.
            Select Case sView
                Case "XY"
                    If sEqp = "Bnd" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcBn(i1), fYcSf1 + fDfYcBn(i1), fXcSf1 + fDfXcBn(i2), fYcSf1 + fDfYcBn(i2))
                    ElseIf sEqp = "Sf" Then
                        ' "Sf" gives two narrow strips, one inside each horizontal edge, rather
                        ' than one solid box. For example, with fXcSf1 = 10, an offset of 0 at i1,
                        ' an offset of 100 at i2 and a width of 5, the strips span x = 10..15 and
                        ' x = 105..110.
                        .DrawBoxFilled(fXcSf1 + fDfXcSf(i1), fYcSf1 + fDfYcSf(i1), fXcSf1 + fDfXcSf(i1) + Dataset.SingleSideFrameWidth, fYcSf1 + fDfYcSf(i2))
                        .DrawBoxFilled(fXcSf1 + fDfXcSf(i2) - Dataset.SingleSideFrameWidth, fYcSf1 + fDfYcSf(i1), fXcSf1 + fDfXcSf(i2), fYcSf1 + fDfYcSf(i2))
                    ElseIf sEqp = "HdI" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcHdI(i1), fYcSf1 + fDfYcHdI(i1), fXcSf1 + fDfXcHdI(i2), fYcSf1 + fDfYcHdI(i2))
                    ElseIf sEqp = "HdO" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcHdO(i1), fYcSf1 + fDfYcHdO(i1), fXcSf1 + fDfXcHdO(i2), fYcSf1 + fDfYcHdO(i2))
                    ElseIf sEqp = "Pln" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcPn(i1), fYcSf1 + fDfYcPn(i1), fXcSf1 + fDfXcPn(i2), fYcSf1 + fDfYcPn(i2))
                    End If
                Case "XZ"
                    If sEqp = "Bnd" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcBn(i1), fZcSf1 + fDfZcBn(i1), fXcSf1 + fDfXcBn(i2), fZcSf1 + fDfZcBn(i2))
                    ElseIf sEqp = "Sf" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcSf(i1), fZcSf1 + fDfZcSf(i1), fXcSf1 + fDfXcSf(i1) + Dataset.SingleSideFrameWidth, fZcSf1 + fDfZcSf(i2))
                        .DrawBoxFilled(fXcSf1 + fDfXcSf(i2) - Dataset.SingleSideFrameWidth, fZcSf1 + fDfZcSf(i1), fXcSf1 + fDfXcSf(i2), fZcSf1 + fDfZcSf(i2))
                    ElseIf sEqp = "HdI" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcHdI(i1), fZcSf1 + fDfZcHdI(i1), fXcSf1 + fDfXcHdI(i2), fZcSf1 + fDfZcHdI(i2))
                    ElseIf sEqp = "HdO" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcHdO(i1), fZcSf1 + fDfZcHdO(i1), fXcSf1 + fDfXcHdO(i2), fZcSf1 + fDfZcHdO(i2))
                    ElseIf sEqp = "Pln" Then
                        .DrawBoxFilled(fXcSf1 + fDfXcPn(i1), fZcSf1 + fDfZcPn(i1), fXcSf1 + fDfXcPn(i2), fZcSf1 + fDfZcPn(i2))
                    End If
                ' ZX swaps the axes, so the Z offsets become the first coordinate and the X
                ' offsets the second. This view has no "Pln" branch, so a plane block draws
                ' nothing here.
                Case "ZX"
                    If sEqp = "Bnd" Then
                        .DrawBoxFilled(fZcSf1 + fDfZcBn(i1), fXcSf1 + fDfXcBn(i1), fZcSf1 + fDfZcBn(i2), fXcSf1 + fDfXcBn(i2))
                    ElseIf sEqp = "Sf" Then
                        .DrawBoxFilled(fZcSf1 + fDfZcSf(i1), fXcSf1 + fDfXcSf(i1), fZcSf1 + fDfZcSf(i2), fXcSf1 + fDfXcSf(i1) + Dataset.SingleSideFrameWidth)
                        .DrawBoxFilled(fZcSf1 + fDfZcSf(i1), fXcSf1 + fDfXcSf(i2) - Dataset.SingleSideFrameWidth, fZcSf1 + fDfZcSf(i2), fXcSf1 + fDfXcSf(i2))
                    ElseIf sEqp = "HdI" Then
                        .DrawBoxFilled(fZcSf1 + fDfZcHdI(i1), fXcSf1 + fDfXcHdI(i1), fZcSf1 + fDfZcHdI(i2), fXcSf1 + fDfXcHdI(i2))
                    ElseIf sEqp = "HdO" Then
                        .DrawBoxFilled(fZcSf1 + fDfZcHdO(i1), fXcSf1 + fDfXcHdO(i1), fZcSf1 + fDfZcHdO(i2), fXcSf1 + fDfXcHdO(i2))
                    End If
                Case "ZY"
                    If sEqp = "Bnd" Then
                        ' The corners run i1, i2-2, i2, i1+2, so each table must hold entries at
                        ' i1+2 and i2-2. For example, i1 = 0 and i2 = 6 walk indices 0, 4, 6, 2 in
                        ' order around the outline. Z goes into fXc as the horizontal coordinate.
                        fXc(0) = fZcSf1 + fDfZcBn(i1)
                        fYc(0) = fYcSf1 + fDfYcBn(i1)

                        fXc(1) = fZcSf1 + fDfZcBn(i2 - 2)
                        fYc(1) = fYcSf1 + fDfYcBn(i2 - 2)

                        fXc(2) = fZcSf1 + fDfZcBn(i2)
                        fYc(2) = fYcSf1 + fDfYcBn(i2)

                        fXc(3) = fZcSf1 + fDfZcBn(i1 + 2)
                        fYc(3) = fYcSf1 + fDfYcBn(i1 + 2)

                        ' The band is only outlined, with four dashed edges; the last edge returns
                        ' to corner 0 to close the shape.
                        .DashLine(fXc(0), fYc(0), fXc(1), fYc(1))
                        .DashLine(fXc(1), fYc(1), fXc(2), fYc(2))
                        .DashLine(fXc(2), fYc(2), fXc(3), fYc(3))
                        .DashLine(fXc(3), fYc(3), fXc(0), fYc(0))
                    ElseIf sEqp = "Sf" Then
                        fXc(0) = fZcSf1 + fDfZcSf(i1)
                        fYc(0) = fYcSf1 + fDfYcSf(i1)

                        fXc(1) = fZcSf1 + fDfZcSf(i2 - 2)
                        fYc(1) = fYcSf1 + fDfYcSf(i2 - 2)

                        fXc(2) = fZcSf1 + fDfZcSf(i2)
                        fYc(2) = fYcSf1 + fDfYcSf(i2)

                        fXc(3) = fZcSf1 + fDfZcSf(i1 + 2)
                        fYc(3) = fYcSf1 + fDfYcSf(i1 + 2)

                        ' Only the first four entries of the shared fXc/fYc arrays are read, and
                        ' this call overwrites them.
                        .DrawPolygon(4, fXc, fYc)
                    ElseIf sEqp = "HdI" Then
                        fXc(0) = fZcSf1 + fDfZcHdI(i1)
                        fYc(0) = fYcSf1 + fDfYcHdI(i1)

                        fXc(1) = fZcSf1 + fDfZcHdI(i2 - 2)
                        fYc(1) = fYcSf1 + fDfYcHdI(i2 - 2)

                        fXc(2) = fZcSf1 + fDfZcHdI(i2)
                        fYc(2) = fYcSf1 + fDfYcHdI(i2)

                        fXc(3) = fZcSf1 + fDfZcHdI(i1 + 2)
                        fYc(3) = fYcSf1 + fDfYcHdI(i1 + 2)

                        .DrawPolygon(4, fXc, fYc)
                    ElseIf sEqp = "HdO" Then
                        fXc(0) = fZcSf1 + fDfZcHdO(i1)
                        fYc(0) = fYcSf1 + fDfYcHdO(i1)

                        fXc(1) = fZcSf1 + fDfZcHdO(i2 - 2)
                        fYc(1) = fYcSf1 + fDfYcHdO(i2 - 2)

                        fXc(2) = fZcSf1 + fDfZcHdO(i2)
                        fYc(2) = fYcSf1 + fDfYcHdO(i2)

                        fXc(3) = fZcSf1 + fDfZcHdO(i1 + 2)
                        fYc(3) = fYcSf1 + fDfYcHdO(i1 + 2)

                        .DrawPolygon(4, fXc, fYc)
                    ElseIf sEqp = "Pln" Then
                        fXc(0) = fZcSf1 + fDfZcPn(i1)
                        fYc(0) = fYcSf1 + fDfYcPn(i1)

                        fXc(1) = fZcSf1 + fDfZcPn(i2 - 2)
                        fYc(1) = fYcSf1 + fDfYcPn(i2 - 2)

                        fXc(2) = fZcSf1 + fDfZcPn(i2)
                        fYc(2) = fYcSf1 + fDfYcPn(i2)

                        fXc(3) = fZcSf1 + fDfZcPn(i1 + 2)
                        fYc(3) = fYcSf1 + fDfYcPn(i1 + 2)

                        .DrawPolygon(4, fXc, fYc)
                    End If
            End Select

            ' Only the brush is released here. The pen handles are module values that this routine
            ' did not create.
            .ObjectDelete(l_hBrush)
        End With
    End Sub
#End Region

End Module
