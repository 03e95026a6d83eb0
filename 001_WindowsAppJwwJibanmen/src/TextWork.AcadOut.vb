' Draws the geometry, labels and summary table held in the class's arrays into the AutoCAD drawing
' that is already running. AcadOut first makes sure the CENTER linetype can be activated, then
' waits for the user to pick a placement point. It then draws, in order: a box, leaders and labels
' for each stMidashi entry, plus a rotated length along each stLine; an optional circled iBldNum
' at the mean of the stPolyline points; one diagram per stTouei entry; and the summary table with
' slanted marks near the average value. The first two parts use the stored coordinates as they
' are. The diagrams and the table are shifted by the picked point. Any error after the handler is
' set ends the run through EXERR, and whatever was drawn before the error stays in the drawing.
Partial Public Class TextWork

    ''' <summary>
    ''' Reads class-level arrays and sizes (iScale, sTextH, siTxtTypeW/H/D) and only adds entities
    ''' to ModelSpace. The same index i is used in stMidashi, stPolyline, TblFlag, stLine and
    ''' stTrape, and in stTouei, stTrape and stMidashi, so those arrays must have at least as many
    ''' entries as the array each loop runs over. The one Double array per role (ArPnt1/2/3,
    ''' BasePoint) is refilled before each AddLine, AddCircle or AddText call, so element 2 (Z)
    ''' stays 0 throughout.
    ''' </summary>
    Public Sub AcadOut()
        Dim Acad As AutoCAD.AcadApplication = Nothing
        Dim ArPnt1(2) As Double
        Dim ArPnt2(2) As Double
        Dim ArPnt3(2) As Double
        Dim ArPnt4(2) As Double
        Dim BasePoint(2) As Double

        Dim LineStr As Object
        Dim StPosX As Double, StPosY As Double
        Dim EnPosX As Double, EnPosY As Double
        Dim CrPosX As Double, CrPosY As Double
        Dim NormalPosX As Double, NormalPosY As Double
        Dim i As Integer, j As Integer

        Dim PI As Double = System.Math.Atan(1) * 4
        Dim CadRadian As Double
        Dim stCadNumStr As String, SetNumStr As String

        Dim intPoint As Integer
        Dim intDecimal As Single = 0
        Dim intTriangle As Integer
        Dim OffsetTriangle As Single

        Dim dCircleR As Single
        Dim OffsetX As Double
        Dim OffsetY As Double

        ' GetObject with no path attaches to an AutoCAD instance that is already running. No On
        ' Error handler is active yet, so if none is running the exception leaves this method
        ' before anything is drawn.
        Acad = CType(GetObject(, "AutoCAD.Application"), AutoCAD.AcadApplication)

        Acad.Visible = True

        With Acad

            '線種データのチェック

            LineStr = .ActiveDocument.ActiveLinetype
            ' With errors suppressed, the code tries to activate CENTER. If that raises, CENTER is
            ' loaded from acad.lin and activated, then the error is cleared. The diagram loop
            ' later activates CENTER through Linetypes.Item without loading it, so this check must
            ' run first. The saved LineStr is restored afterwards so the per-item section draws
            ' with the user's original linetype.
            On Error Resume Next
            .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("CENTER")
            ' Any non-zero Err.Number counts as True here, so every failure of the first
            ' activation leads to the load.
            If Err.Number Then
                .ActiveDocument.Linetypes.Load("CENTER", "acad.lin")
                .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("CENTER")
                Err.Clear()
            End If
            On Error GoTo 0
            ' Runs after On Error GoTo 0, so a failure to restore the original linetype is no
            ' longer suppressed.
            .ActiveDocument.ActiveLinetype = LineStr

            '***************************************************
            '配置点設定表示
            '***************************************************
            ' A cancelled pick raises an error, which goes to EXERR like any failure below.
            On Error GoTo EXERR
            Form9.Show()
            ' The prompt form stays open only while GetPoint waits. The returned point is copied
            ' into ArPnt4, and its X and Y are added to every coordinate in the diagram and table
            ' sections. Its Z is never used.
            ArPnt4 = .ActiveDocument.Utility.GetPoint(, "配置点を指定: ")
            Form9.Close()

        End With


FOUT_ABT:

        On Error GoTo EXERR
        ' For each entry, a template point is mapped to drawing space as vertex + (BoxPst +
        ' template offset) / iScale. Example: vertex (100, 50), BoxPst (200, 0), template start
        ' (0, 30) and iScale 100 give (100 + 200/100, 50 + 30/100) = (102, 50.3).
        For i = 0 To UBound(stMidashi)

            ' TblFlag(i) chooses the template. At 0, stMBox supplies four box segments, two Sikir
            ' segments, the number position and a second name line. Any other value uses stMBox2:
            ' four box segments, one Sikir segment, and no second name line.
            If TblFlag(i) = 0 Then

                For j = 0 To 3

                    StPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox.Box(j).StPoint.ptX) / iScale
                    StPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox.Box(j).StPoint.ptY) / iScale
                    EnPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox.Box(j).EnPoint.ptX) / iScale
                    EnPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox.Box(j).EnPoint.ptY) / iScale

                    ArPnt1(0) = StPosX : ArPnt1(1) = StPosY : ArPnt1(2) = 0
                    ArPnt2(0) = EnPosX : ArPnt2(1) = EnPosY : ArPnt2(2) = 0

                    With Acad
                        .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
                    End With

                Next

                For j = 0 To 1

                    StPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox.Sikir(j).StPoint.ptX) / iScale
                    StPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox.Sikir(j).StPoint.ptY) / iScale
                    EnPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox.Sikir(j).EnPoint.ptX) / iScale
                    EnPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox.Sikir(j).EnPoint.ptY) / iScale

                    ArPnt1(0) = StPosX : ArPnt1(1) = StPosY : ArPnt1(2) = 0
                    ArPnt2(0) = EnPosX : ArPnt2(1) = EnPosY : ArPnt2(2) = 0

                    With Acad
                        .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
                    End With

                Next

            Else

                For j = 0 To 3

                    StPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox2.Box(j).StPoint.ptX) / iScale
                    StPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox2.Box(j).StPoint.ptY) / iScale
                    EnPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox2.Box(j).EnPoint.ptX) / iScale
                    EnPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox2.Box(j).EnPoint.ptY) / iScale

                    ArPnt1(0) = StPosX : ArPnt1(1) = StPosY : ArPnt1(2) = 0
                    ArPnt2(0) = EnPosX : ArPnt2(1) = EnPosY : ArPnt2(2) = 0

                    With Acad
                        .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
                    End With

                Next

                ' The stMBox2 variant has a single Sikir segment, so only index 0 is read.
                For j = 0 To 0

                    StPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox2.Sikir(j).StPoint.ptX) / iScale
                    StPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox2.Sikir(j).StPoint.ptY) / iScale
                    EnPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox2.Sikir(j).EnPoint.ptX) / iScale
                    EnPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox2.Sikir(j).EnPoint.ptY) / iScale

                    ArPnt1(0) = StPosX : ArPnt1(1) = StPosY : ArPnt1(2) = 0
                    ArPnt2(0) = EnPosX : ArPnt2(1) = EnPosY : ArPnt2(2) = 0

                    With Acad
                        .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
                    End With

                Next

            End If

            ' Hikid offsets are scaled and added to the vertex without BoxPst, so leaders are
            ' placed relative to the polyline point and not to the box.
            For j = 0 To 1

                '引出線

                StPosX = stPolyline(i).ptX + stMidashi(i).Hikid(j).StPoint.ptX / iScale
                StPosY = stPolyline(i).ptY + stMidashi(i).Hikid(j).StPoint.ptY / iScale
                EnPosX = stPolyline(i).ptX + stMidashi(i).Hikid(j).EnPoint.ptX / iScale
                EnPosY = stPolyline(i).ptY + stMidashi(i).Hikid(j).EnPoint.ptY / iScale

                ArPnt1(0) = StPosX : ArPnt1(1) = StPosY : ArPnt1(2) = 0
                ArPnt2(0) = EnPosX : ArPnt2(1) = EnPosY : ArPnt2(2) = 0

                With Acad
                    .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
                End With

                ' Only the first leader gets a circle at its start. Its radius is sTextH / 5, for
                ' example 2.5 / 5 = 0.5.
                If j = 0 Then

                    '円(始点を起筆風に)

                    dCircleR = sTextH / 5

                    ArPnt3(0) = StPosX : ArPnt3(1) = StPosY : ArPnt3(2) = 0

                    With Acad
                        .ActiveDocument.ModelSpace.AddCircle(ArPnt3, dCircleR)
                    End With

                End If

            Next

            If TblFlag(i) = 0 Then

                'テキスト(図面No)
                stCadNumStr = stMidashi(i).NumStr
                StPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox.NumPst.ptX) / iScale
                StPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox.NumPst.ptY) / iScale
                ' Text insertion points are raised by 0.2 × sTextH above the computed position.
                ' With sTextH 2.5 that is 0.5. The same lift is used for most text below.
                BasePoint(0) = StPosX : BasePoint(1) = StPosY + sTextH * 0.2

                With Acad
                    .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
                End With

            Else


                'テキスト(図面No)
                stCadNumStr = stMidashi(i).NumStr
                StPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox2.NumPst.ptX) / iScale
                StPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox2.NumPst.ptY) / iScale
                BasePoint(0) = StPosX : BasePoint(1) = StPosY + sTextH * 0.2

                With Acad
                    .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
                End With

            End If


            'テキスト(名称1)
            stCadNumStr = stMidashi(i).Lvl1Str
            ' The position of the first name line always comes from stMBox.Lvl1Pst, whatever
            ' TblFlag(i) holds.
            StPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox.Lvl1Pst.ptX) / iScale
            StPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox.Lvl1Pst.ptY) / iScale
            BasePoint(0) = StPosX : BasePoint(1) = StPosY + sTextH * 0.2

            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With


            If TblFlag(i) = 0 Then

                'テキスト(名称2)
                stCadNumStr = stMidashi(i).Lvl2Str
                StPosX = stPolyline(i).ptX + (stMidashi(i).BoxPst.ptX + stMBox.Lvl2Pst.ptX) / iScale
                StPosY = stPolyline(i).ptY + (stMidashi(i).BoxPst.ptY + stMBox.Lvl2Pst.ptY) / iScale
                BasePoint(0) = StPosX : BasePoint(1) = StPosY + sTextH * 0.2

                With Acad
                    .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
                End With

            End If


            '計測線の距離(テキスト)

            stCadNumStr = Format(stTrape(i).Lngth, "#,###")

            ' stLine endpoints are used as drawing coordinates directly: there is no iScale
            ' division and no picked-point offset. CrPos holds the line direction, and NormalPos
            ' starts at the midpoint before the text offsets are added.
            StPosX = stLine(i).StPoint.ptX
            StPosY = stLine(i).StPoint.ptY
            EnPosX = stLine(i).EnPoint.ptX
            EnPosY = stLine(i).EnPoint.ptY

            CrPosX = EnPosX - StPosX
            CrPosY = EnPosY - StPosY

            NormalPosX = (StPosX + EnPosX) / 2
            NormalPosY = (StPosY + EnPosY) / 2

            ' stnPos holds the X and Y components that MyCal.AxisToUnitC returns for the
            ' start-to-end segment. stnPos2 comes from MyCal.NormalVectorLC applied to the
            ' start-to-midpoint result. Both are taken from the original direction, before any
            ' sign flip below.
            Dim stnPosX As Double = MyCal.AxisToUnitC(StPosX, StPosY, EnPosX, EnPosY).amtX
            Dim stnPosY As Double = MyCal.AxisToUnitC(StPosX, StPosY, EnPosX, EnPosY).amtY
            Dim stnPos2X As Double = MyCal.NormalVectorLC(MyCal.AxisToUnitC(StPosX, StPosY, NormalPosX, NormalPosY)).amtX
            Dim stnPos2Y As Double = MyCal.NormalVectorLC(MyCal.AxisToUnitC(StPosX, StPosY, NormalPosX, NormalPosY)).amtY

            ' The anchor moves along stnPos by a quarter of Len × siTxtTypeW / iScale, and across
            ' along stnPos2 by 0.2 × sTextH. When a branch negates CrPos, both signs of the shift
            ' reverse too. Example: "12,345" with width 250 and iScale 100 gives 6 × 250 / 100 / 4
            ' = 3.75 along the line.
            If CrPosX <= 0.0# And CrPosY < 0.0# Then


                CrPosX = CrPosX * -1
                CrPosY = CrPosY * -1

                NormalPosX = NormalPosX + stnPosX * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 - stnPos2X * sTextH * 0.2
                NormalPosY = NormalPosY + stnPosY * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 - stnPos2Y * sTextH * 0.2

            ElseIf CrPosX > 0.0# And CrPosY < 0.0# Then

                If System.Math.Abs(CrPosY / CrPosX) > 1.0# Then

                    CrPosX = CrPosX * -1
                    CrPosY = CrPosY * -1

                    NormalPosX = NormalPosX + stnPosX * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 - stnPos2X * sTextH * 0.2
                    NormalPosY = NormalPosY + stnPosY * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 - stnPos2Y * sTextH * 0.2

                Else

                    NormalPosX = NormalPosX + stnPosX * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 * -1 + stnPos2X * sTextH * 0.2
                    NormalPosY = NormalPosY + stnPosY * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 * -1 + stnPos2Y * sTextH * 0.2

                End If

            ElseIf CrPosX < 0.0# And CrPosY >= 0.0# Then

                If System.Math.Abs(CrPosY / CrPosX) < 1.0# Then

                    CrPosX = CrPosX * -1
                    CrPosY = CrPosY * -1

                    NormalPosX = NormalPosX + stnPosX * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 - stnPos2X * sTextH * 0.2
                    NormalPosY = NormalPosY + stnPosY * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 - stnPos2Y * sTextH * 0.2

                Else

                    NormalPosX = NormalPosX + stnPosX * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 * -1 + stnPos2X * sTextH * 0.2
                    NormalPosY = NormalPosY + stnPosY * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 * -1 + stnPos2Y * sTextH * 0.2

                End If

            Else

                NormalPosX = NormalPosX + stnPosX * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 * -1 + stnPos2X * sTextH * 0.2
                NormalPosY = NormalPosY + stnPosY * (Len(stCadNumStr) * siTxtTypeW / iScale) / 2 / 2 * -1 + stnPos2Y * sTextH * 0.2

            End If

            '角度設定
            If CrPosX = 0.0# And CrPosY = 0.0# Then
                CadRadian = 0.0#
            ElseIf CrPosX = 0.0# And CrPosY > 0.0# Then
                CadRadian = PI / 2
            ElseIf CrPosX = 0.0# And CrPosY < 0.0# Then
                CadRadian = PI / 2 * -1
            ElseIf CrPosY = 0.0# And CrPosX > 0.0# Then
                CadRadian = 0.0#
            ElseIf CrPosY = 0.0# And CrPosX < 0.0# Then
                CadRadian = PI
            Else
                CadRadian = System.Math.Atan(CrPosY / CrPosX)
                If CrPosY < 0.0# And CrPosX > 0.0# Then
                    CadRadian = System.Math.Atan(CrPosY / CrPosX)
                ElseIf CrPosY < 0.0# And CrPosX < 0.0# Then
                    CadRadian = System.Math.Atan(CrPosY / CrPosX) + PI
                ElseIf CrPosY > 0.0# And CrPosX > 0.0# Then
                    CadRadian = System.Math.Atan(CrPosY / CrPosX)
                ElseIf CrPosY > 0.0# And CrPosX < 0.0# Then
                    CadRadian = System.Math.Atan(CrPosY / CrPosX) + PI
                Else
                    CadRadian = System.Math.Atan(CrPosY / CrPosX) + PI
                End If
            End If


            BasePoint(0) = NormalPosX : BasePoint(1) = NormalPosY
            With Acad
                ' AddText returns the new text entity. It is rotated about its own insertion point
                ' by CadRadian radians, so the anchor computed above stays in place.
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH).Rotate(BasePoint, CadRadian)
            End With

        Next i

        '円記号

        Dim SumX As Double, SumY As Double
        Dim AvgX As Double, AvgY As Double
        Dim iPosNum As Integer

        ' SumX and SumY add up every stPolyline point over the stMidashi range, but iPosNum counts
        ' only points that are not at the origin. The mean below is therefore taken over the
        ' non-origin points.
        SumX = 0
        SumY = 0
        iPosNum = 0

        For i = 0 To UBound(stMidashi)

            StPosX = stPolyline(i).ptX
            StPosY = stPolyline(i).ptY

            SumX = SumX + StPosX
            SumY = SumY + StPosY

            ' A vertex at (0, 0) adds nothing to the sums and is not counted. If none qualify,
            ' iPosNum is 0 and the Double division gives Infinity or NaN instead of raising.
            If (StPosX <> 0) Or (StPosY <> 0) Then iPosNum = iPosNum + 1

        Next

        ' The circled count is drawn only when there are at least two entries (UBound > 0) and
        ' iBldNum is positive. The circle radius is siTxtTypeH / iScale × 0.6. For example, 250 /
        ' 100 × 0.6 = 1.5. Its centre moves right by a quarter character width per digit and up by
        ' sTextH / iScale / 2 from the text base.
        If (UBound(stMidashi) > 0) And (iBldNum > 0) Then

            AvgX = SumX / iPosNum
            AvgY = SumY / iPosNum

            stCadNumStr = iBldNum.ToString

            BasePoint(0) = AvgX : BasePoint(1) = AvgY

            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

            dCircleR = siTxtTypeH / iScale * 1.2 / 2


            ArPnt3(0) = AvgX + stCadNumStr.Length * siTxtTypeW / iScale / 4 : ArPnt3(1) = AvgY + sTextH / iScale / 2 : ArPnt3(2) = 0

            With Acad
                .ActiveDocument.ModelSpace.AddCircle(ArPnt3, dCircleR)
            End With


        End If

        ' Each diagram uses the stTouei coordinates plus the picked point, with no iScale
        ' division. CENTER is made active only for the GL line and LineStr is restored right
        ' after, so every other entity in the loop uses the original linetype.
        For i = 0 To UBound(stTouei)
            StPosX = stTouei(i).GL_Line.StPoint.ptX
            StPosY = stTouei(i).GL_Line.StPoint.ptY
            EnPosX = stTouei(i).GL_Line.EnPoint.ptX
            EnPosY = stTouei(i).GL_Line.EnPoint.ptY

            '投影線
            With Acad
                .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("CENTER")
            End With
            ArPnt1(0) = StPosX + ArPnt4(0) : ArPnt1(1) = StPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = EnPosX + ArPnt4(0) : ArPnt2(1) = EnPosY + ArPnt4(1) : ArPnt2(2) = 0
            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
                .ActiveDocument.ActiveLinetype = LineStr
            End With

            stCadNumStr = "▽設計GL"

            ' The GL label starts a quarter of siTxtTypeW / iScale to the right of the line start,
            ' for example 250 × 0.25 / 100 = 0.625.
            OffsetX = siTxtTypeW * 0.25 / iScale

            BasePoint(0) = StPosX + ArPnt4(0) + OffsetX : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2

            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

            ' This radius is set once per diagram and used for both end circles of SunpMain
            ' further down. With sTextH 2.5 it is 0.25.
            dCircleR = sTextH / 10

            'ベースライン1
            For j = 0 To 3

                ' All four Square edges are drawn. Edges 0 and 1 also get a height label at their
                ' midpoints, rotated by π/2 so the label runs vertically.
                StPosX = stTouei(i).Square(j).StPoint.ptX
                StPosY = stTouei(i).Square(j).StPoint.ptY
                EnPosX = stTouei(i).Square(j).EnPoint.ptX
                EnPosY = stTouei(i).Square(j).EnPoint.ptY

                ArPnt1(0) = StPosX + ArPnt4(0) : ArPnt1(1) = StPosY + ArPnt4(1) : ArPnt1(2) = 0
                ArPnt2(0) = EnPosX + ArPnt4(0) : ArPnt2(1) = EnPosY + ArPnt4(1) : ArPnt2(2) = 0

                With Acad
                    .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
                End With

                'テキスト
                If j = 0 Then
                    ' StHgt / 1000 is shown with three decimals: 1250 gives "1.250". The label
                    ' sits 0.2 × sTextH left of the midpoint and is lowered by a quarter of Length
                    ' × siTxtTypeW / iScale. For example, 5 × 250 / 100 / 4 = 3.125.
                    NormalPosX = (StPosX + EnPosX) / 2
                    NormalPosY = (StPosY + EnPosY) / 2

                    stCadNumStr = Format(stTrape(i).StHgt / 1000, "0.000")

                    OffsetY = siTxtTypeW * stCadNumStr.Length * 0.5 * 0.5 / iScale

                    BasePoint(0) = NormalPosX + ArPnt4(0) - sTextH * 0.2 : BasePoint(1) = NormalPosY + ArPnt4(1) - OffsetY
                    With Acad
                        .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, (sTextH)).Rotate(BasePoint, PI / 2)
                    End With
                End If

                ' The end-height label uses EnHgt in the same way. It is placed 1.05 × siTxtTypeW
                ' / iScale to the right of the edge midpoint instead of to the left.
                If j = 1 Then
                    NormalPosX = (StPosX + EnPosX) / 2
                    NormalPosY = (StPosY + EnPosY) / 2

                    stCadNumStr = Format(stTrape(i).EnHgt / 1000, "0.000")

                    OffsetX = siTxtTypeW * 1.05 / iScale
                    OffsetY = siTxtTypeW * stCadNumStr.Length * 0.5 * 0.5 / iScale

                    BasePoint(0) = NormalPosX + ArPnt4(0) + OffsetX : BasePoint(1) = NormalPosY + ArPnt4(1) - OffsetY
                    With Acad
                        .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, (sTextH)).Rotate(BasePoint, PI / 2)
                    End With

                End If

            Next

            'ベースライン2
            StPosX = stTouei(i).SunpMain.StPoint.ptX
            ' The SunpMain segment gets a circle at each end. Its length label is centred above
            ' the segment: it starts at the midpoint minus a quarter of the estimated text width
            ' and is raised by 0.2 × sTextH.
            StPosY = stTouei(i).SunpMain.StPoint.ptY
            EnPosX = stTouei(i).SunpMain.EnPoint.ptX
            EnPosY = stTouei(i).SunpMain.EnPoint.ptY

            ArPnt1(0) = StPosX + ArPnt4(0) : ArPnt1(1) = StPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = EnPosX + ArPnt4(0) : ArPnt2(1) = EnPosY + ArPnt4(1) : ArPnt2(2) = 0
            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
            End With

            ArPnt3(0) = StPosX + ArPnt4(0) : ArPnt3(1) = StPosY + ArPnt4(1) : ArPnt3(2) = 0
            With Acad
                .ActiveDocument.ModelSpace.AddCircle(ArPnt3, dCircleR)
            End With

            ArPnt3(0) = EnPosX + ArPnt4(0) : ArPnt3(1) = EnPosY + ArPnt4(1) : ArPnt3(2) = 0
            With Acad
                .ActiveDocument.ModelSpace.AddCircle(ArPnt3, dCircleR)
            End With

            'テキスト

            stCadNumStr = Format(stTrape(i).Lngth, "#,###")
            OffsetX = siTxtTypeW * stCadNumStr.Length * 0.5 * 0.5 / iScale

            BasePoint(0) = (StPosX + EnPosX) / 2 - OffsetX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2

            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With


            'Ｓ

            StPosX = stTouei(i).SunpSubS.StPoint.ptX
            ' The SunpSubS segment is labelled with this entry's NumStr. The label sits half a
            ' character width left of the segment start and 1.25 × text height below it.
            StPosY = stTouei(i).SunpSubS.StPoint.ptY
            EnPosX = stTouei(i).SunpSubS.EnPoint.ptX
            EnPosY = stTouei(i).SunpSubS.EnPoint.ptY

            ArPnt1(0) = StPosX + ArPnt4(0) : ArPnt1(1) = StPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = EnPosX + ArPnt4(0) : ArPnt2(1) = EnPosY + ArPnt4(1) : ArPnt2(2) = 0
            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
            End With

            stCadNumStr = stMidashi(i).NumStr
            OffsetX = siTxtTypeW * 0.5 / iScale
            OffsetY = siTxtTypeH * 1.25 / iScale

            BasePoint(0) = StPosX + ArPnt4(0) - OffsetX : BasePoint(1) = StPosY + ArPnt4(1) - OffsetY

            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With


            'Ｅ
            StPosX = stTouei(i).SunpSubE.StPoint.ptX
            ' The SunpSubE segment is labelled with the next entry's NumStr, and the last diagram
            ' wraps to entry 0. With three diagrams (UBound 2), diagram 2 shows
            ' stMidashi(0).NumStr. stMidashi therefore needs at least as many entries as stTouei.
            StPosY = stTouei(i).SunpSubE.StPoint.ptY
            EnPosX = stTouei(i).SunpSubE.EnPoint.ptX
            EnPosY = stTouei(i).SunpSubE.EnPoint.ptY

            ArPnt1(0) = StPosX + ArPnt4(0) : ArPnt1(1) = StPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = EnPosX + ArPnt4(0) : ArPnt2(1) = EnPosY + ArPnt4(1) : ArPnt2(2) = 0
            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
            End With

            If i = UBound(stTouei) Then
                stCadNumStr = stMidashi(0).NumStr
            Else
                stCadNumStr = stMidashi(i + 1).NumStr
            End If

            OffsetX = siTxtTypeW * 0.5 / iScale
            OffsetY = siTxtTypeH * 1.25 / iScale

            BasePoint(0) = StPosX + ArPnt4(0) - OffsetX : BasePoint(1) = StPosY + ArPnt4(1) - OffsetY

            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

        Next

FOUT_Table:

        ' Every table X coordinate is the template value divided by iScale, plus IntLinePos, plus
        ' the picked X. For example, dMaxLng 60 and a first GL end X of 5 give IntLinePos = 70.
        ' stTouei must have at least one entry, or this line raises and control goes to EXERR.
        Dim IntLinePos As Double = dMaxLng + stTouei(0).GL_Line.EnPoint.ptX * 2


        '✕建て数値(円内)

        If iBldNum > 0 Then

            ' The circled iBldNum is placed relative to the start of the table's first row line.
            ' The text moves right by half the text height and up by a third of the character
            ' width, both scaled by iScale.
            StPosX = stTable.Rows(0).StPoint.ptX / iScale + IntLinePos + siTxtTypeH / iScale / 2
            StPosY = stTable.Rows(0).StPoint.ptY / iScale + siTxtTypeW / iScale / 3

            stCadNumStr = CType(iBldNum, String)


            BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

            dCircleR = siTxtTypeH / iScale * 1.2 / 2

            ' The circle centre is offset like the one at the polyline mean, but its vertical lift
            ' uses siTxtTypeH / iScale / 2 × 1.07 from the row position, not sTextH.
            ArPnt3(0) = StPosX + stCadNumStr.ToString.Length * siTxtTypeW / iScale / 4 + ArPnt4(0) : ArPnt3(1) = StPosY + siTxtTypeH / iScale / 2 * 1.07 + ArPnt4(1) : ArPnt3(2) = 0
            With Acad
                .ActiveDocument.ModelSpace.AddCircle(ArPnt3, dCircleR)
            End With

        End If

        '表


        For i = 0 To UBound(stTable.Rows)

            ' Every row line and column line of the table is drawn from its template start and end
            ' points, with the same scale and offsets.
            StPosX = stTable.Rows(i).StPoint.ptX / iScale + IntLinePos
            StPosY = stTable.Rows(i).StPoint.ptY / iScale

            EnPosX = stTable.Rows(i).EnPoint.ptX / iScale + IntLinePos
            EnPosY = stTable.Rows(i).EnPoint.ptY / iScale

            ArPnt1(0) = StPosX + ArPnt4(0) : ArPnt1(1) = StPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = EnPosX + ArPnt4(0) : ArPnt2(1) = EnPosY + ArPnt4(1) : ArPnt2(2) = 0

            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
            End With

        Next

        For i = 0 To UBound(stTable.Columns)

            StPosX = stTable.Columns(i).StPoint.ptX / iScale + IntLinePos
            StPosY = stTable.Columns(i).StPoint.ptY / iScale

            EnPosX = stTable.Columns(i).EnPoint.ptX / iScale + IntLinePos
            EnPosY = stTable.Columns(i).EnPoint.ptY / iScale

            ArPnt1(0) = StPosX + ArPnt4(0) : ArPnt1(1) = StPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = EnPosX + ArPnt4(0) : ArPnt2(1) = EnPosY + ArPnt4(1) : ArPnt2(2) = 0

            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
            End With

        Next


        'トップ範囲テキスト
        stCadNumStr = "範囲"

        ' The three header cells are filled from TopMdsPst indices 0 to 2.
        StPosX = stTable.TopMdsPst(0).ptX / iScale + IntLinePos
        StPosY = stTable.TopMdsPst(0).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With

        'トップ周長
        stCadNumStr = "周長(m)"
        StPosX = stTable.TopMdsPst(1).ptX / iScale + IntLinePos
        StPosY = stTable.TopMdsPst(1).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With

        'トップ面積
        stCadNumStr = "面積(㎡)"
        StPosX = stTable.TopMdsPst(2).ptX / iScale + IntLinePos
        StPosY = stTable.TopMdsPst(2).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With

        ' Each value column loops over the upper bound of its own string array and writes to
        ' CntnsPst(i, column), with columns 0 to 4 in this order. CntnsPst must have as many rows
        ' as the longest of these arrays.
        For i = 0 To UBound(sEachRng)
            'インデックス(範囲)
            stCadNumStr = sEachRng(i)

            StPosX = stTable.CntnsPst(i, 0).ptX / iScale + IntLinePos
            StPosY = stTable.CntnsPst(i, 0).ptY / iScale

            BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

        Next

        For i = 0 To UBound(sEachLngth)
            'インデックス(周長)
            stCadNumStr = sEachLngth(i)

            StPosX = stTable.CntnsPst(i, 1).ptX / iScale + IntLinePos
            StPosY = stTable.CntnsPst(i, 1).ptY / iScale

            BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

        Next

        For i = 0 To UBound(sEachCal1)
            'インデックス(面積)
            stCadNumStr = sEachCal1(i)

            StPosX = stTable.CntnsPst(i, 2).ptX / iScale + IntLinePos
            StPosY = stTable.CntnsPst(i, 2).ptY / iScale

            BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

        Next

        For i = 0 To UBound(sEachCal2)
            'インデックス(面積／周長)
            stCadNumStr = sEachCal2(i)

            StPosX = stTable.CntnsPst(i, 3).ptX / iScale + IntLinePos
            StPosY = stTable.CntnsPst(i, 3).ptY / iScale

            BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

        Next

        For i = 0 To UBound(sEachSum)
            'インデックス(累積)
            stCadNumStr = sEachSum(i)

            StPosX = stTable.CntnsPst(i, 4).ptX / iScale + IntLinePos
            StPosY = stTable.CntnsPst(i, 4).ptY / iScale

            BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

        Next

        'トータル「合計」
        stCadNumStr = "合計"
        ' The bottom rows use BtmSum1Pst (label, total length, total area) and BtmSum2Pst (label,
        ' sum, average). The strings are written exactly as they are already formatted.
        StPosX = stTable.BtmSum1Pst(0).ptX / iScale + IntLinePos
        StPosY = stTable.BtmSum1Pst(0).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With

        'トータル「周長」
        stCadNumStr = sTotalLng
        StPosX = stTable.BtmSum1Pst(1).ptX / iScale + IntLinePos
        StPosY = stTable.BtmSum1Pst(1).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With

        'トータル「面積」
        stCadNumStr = sTotalSum
        StPosX = stTable.BtmSum1Pst(2).ptX / iScale + IntLinePos
        StPosY = stTable.BtmSum1Pst(2).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With


        'トータル「面積/周長」
        stCadNumStr = "面積／周長"
        StPosX = stTable.BtmSum2Pst(0).ptX / iScale + IntLinePos
        StPosY = stTable.BtmSum2Pst(0).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With

        'トータル　面積／周長　合計
        stCadNumStr = sLastCal
        StPosX = stTable.BtmSum2Pst(1).ptX / iScale + IntLinePos
        StPosY = stTable.BtmSum2Pst(1).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With

        'トータル　面積／周長　平均
        stCadNumStr = sAverage
        ' StPosX and StPosY keep the position of this average cell after the text is drawn. All of
        ' the slanted marks below are placed relative to that position.
        StPosX = stTable.BtmSum2Pst(2).ptX / iScale + IntLinePos
        StPosY = stTable.BtmSum2Pst(2).ptY / iScale

        BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
        With Acad
            .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
        End With

        ' intTriangle is 1 when sAverage ends in "000". For example, "1.000" gives 1 and "-0.125"
        ' gives 0. A value of 1 skips the three conditional marks below.
        If Right(stCadNumStr, 3) = "000" Then

            intTriangle = 1

        Else

            intTriangle = 0

        End If

        ' Double.Parse followed by Floor keeps only the integer part, and negative values round
        ' down: "12.345" gives "12", and "-0.125" gives "-1". A string that does not parse raises,
        ' and control goes to EXERR.
        SetNumStr = System.Math.Floor(Double.Parse(stCadNumStr)).ToString

        ' intPoint is the character count of the integer part, raised by one at certain lengths. A
        ' negative value (sign included) is raised at lengths 5 to 7. Any other value is raised at
        ' lengths 4 to 6. For example, "12" gives 2, "1234" gives 5, "-1" gives 2, and "-1234"
        ' gives 6.
        If Val(stCadNumStr) < 0 Then

            If SetNumStr.Length = 0 Then
                intPoint = 0
            ElseIf SetNumStr.Length = 5 Then
                intPoint = 6
            ElseIf SetNumStr.Length = 6 Then
                intPoint = 7
            ElseIf SetNumStr.Length = 7 Then
                intPoint = 8
            Else
                intPoint = SetNumStr.Length
            End If

        Else
            If SetNumStr.Length = 0 Then
                intPoint = 0
            ElseIf SetNumStr.Length = 4 Then
                intPoint = 5
            ElseIf SetNumStr.Length = 5 Then
                intPoint = 6
            ElseIf SetNumStr.Length = 6 Then
                intPoint = 7
            Else
                intPoint = SetNumStr.Length
            End If
        End If

        ' For negative averages, the shift subtracted from every mark position is doubled. With
        ' siTxtTypeD 50 and iScale 100 it is 1.0 instead of 0.5.
        If Val(stCadNumStr) < 0 Then
            OffsetTriangle = siTxtTypeD / iScale * 2
        Else
            OffsetTriangle = siTxtTypeD / iScale
        End If

        '▽位置設定・・・
        If Val(stCadNumStr) < 0 And intTriangle = 0 And Left(Right(sAverage, 4), 1) = "9" And Left(Right(sAverage, 5), 1) = "9" Then

            ' Each mark is a slanted line. It runs from (x, y + siTxtTypeH / iScale) down to the
            ' next slot minus siTxtTypeD / iScale / 2 at the cell baseline. Here x = StPosX +
            ' (intPoint + 4 + intDecimal + k) × (W + D) / iScale / 2 − OffsetTriangle, and
            ' intDecimal stays 0. Example: intPoint 2, W 250, D 50, iScale 100, k = -3 gives slot
            ' 3 × 1.5 = 4.5, ending at 4 × 1.5 − 0.25 = 5.75, both minus OffsetTriangle.
            EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 3) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
            EnPosY = StPosY + siTxtTypeH / iScale

            NormalPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 3 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 - OffsetTriangle
            NormalPosY = StPosY

            ArPnt1(0) = EnPosX + ArPnt4(0) : ArPnt1(1) = EnPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = NormalPosX + ArPnt4(0) : ArPnt2(1) = NormalPosY + ArPnt4(1) : ArPnt2(2) = 0

            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
            End With


            EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 3) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
            EnPosY = StPosY - siTxtTypeH / iScale * 1.25

            BasePoint(0) = EnPosX + ArPnt4(0) : BasePoint(1) = EnPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                ' The digit under this mark is the fifth character from the end of sAvrGL. For
                ' "12.345", Right gives "2.345" and Left then takes "2".
                .ActiveDocument.ModelSpace.AddText(Left(Right(sAvrGL, 5), 1), BasePoint, sTextH)
            End With


        End If


        ' The second conditional mark uses slot k = -2 and needs only the fourth character from
        ' the end of sAverage to be "9". Its digit is the fourth character from the end of sAvrGL.
        If Val(stCadNumStr) < 0 And intTriangle = 0 And Left(Right(sAverage, 4), 1) = "9" Then

            EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
            EnPosY = StPosY + siTxtTypeH / iScale

            NormalPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 2 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 - OffsetTriangle
            NormalPosY = StPosY

            ArPnt1(0) = EnPosX + ArPnt4(0) : ArPnt1(1) = EnPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = NormalPosX + ArPnt4(0) : ArPnt2(1) = NormalPosY + ArPnt4(1) : ArPnt2(2) = 0

            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
            End With

            EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
            EnPosY = StPosY - siTxtTypeH / iScale * 1.25

            BasePoint(0) = EnPosX + ArPnt4(0) : BasePoint(1) = EnPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(Left(Right(sAvrGL, 4), 1), BasePoint, sTextH)
            End With


        End If

        ' The third conditional mark, at k = -1, needs only a negative average that does not end
        ' in "000". Its digit is the third character from the end of sAvrGL.
        If Val(stCadNumStr) < 0 And intTriangle = 0 Then

            EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
            EnPosY = StPosY + siTxtTypeH / iScale

            NormalPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 - OffsetTriangle
            NormalPosY = StPosY

            ArPnt1(0) = EnPosX + ArPnt4(0) : ArPnt1(1) = EnPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = NormalPosX + ArPnt4(0) : ArPnt2(1) = NormalPosY + ArPnt4(1) : ArPnt2(2) = 0

            With Acad
                .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)
            End With

            EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
            EnPosY = StPosY - siTxtTypeH / iScale * 1.25

            BasePoint(0) = EnPosX + ArPnt4(0) : BasePoint(1) = EnPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(Left(Right(sAvrGL, 3), 1), BasePoint, sTextH)
            End With

        End If

        ' Three marks at k = 0, 1 and 2 are drawn for every value, each one slot (W + D) / iScale
        ' / 2 further right. They have no digits under them.
        EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
        EnPosY = StPosY + siTxtTypeH / iScale

        NormalPosX = StPosX + ((intPoint + 3 + 1) + intDecimal + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 - OffsetTriangle
        NormalPosY = StPosY

        ArPnt1(0) = EnPosX + ArPnt4(0) : ArPnt1(1) = EnPosY + ArPnt4(1) : ArPnt1(2) = 0
        ArPnt2(0) = NormalPosX + ArPnt4(0) : ArPnt2(1) = NormalPosY + ArPnt4(1) : ArPnt2(2) = 0

        With Acad
            .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)

            EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
            EnPosY = StPosY + siTxtTypeH / iScale

            NormalPosX = StPosX + ((intPoint + 3 + 1) + intDecimal + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 - OffsetTriangle
            NormalPosY = StPosY

            ArPnt1(0) = EnPosX + ArPnt4(0) : ArPnt1(1) = EnPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = NormalPosX + ArPnt4(0) : ArPnt2(1) = NormalPosY + ArPnt4(1) : ArPnt2(2) = 0

            .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)

            EnPosX = StPosX + ((intPoint + 3 + 1) + intDecimal + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - OffsetTriangle
            EnPosY = StPosY + siTxtTypeH / iScale

            NormalPosX = StPosX + ((intPoint + 3 + 1) + intDecimal + 1 + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 - OffsetTriangle
            NormalPosY = StPosY

            ArPnt1(0) = EnPosX + ArPnt4(0) : ArPnt1(1) = EnPosY + ArPnt4(1) : ArPnt1(2) = 0
            ArPnt2(0) = NormalPosX + ArPnt4(0) : ArPnt2(1) = NormalPosY + ArPnt4(1) : ArPnt2(2) = 0

            .ActiveDocument.ModelSpace.AddLine(ArPnt1, ArPnt2)

            'トータル　面積／周長　平均地盤面
            stCadNumStr = "平均地盤面"
            ' The last table row writes its label and sAvrGL at BtmSum3Pst. These positions are
            ' computed again from the template, not from the StPosX left over from the marks.
            StPosX = stTable.BtmSum3Pst(0).ptX / iScale + IntLinePos
            StPosY = stTable.BtmSum3Pst(0).ptY / iScale

            BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With

            stCadNumStr = sAvrGL
            StPosX = stTable.BtmSum3Pst(1).ptX / iScale + IntLinePos
            StPosY = stTable.BtmSum3Pst(1).ptY / iScale

            BasePoint(0) = StPosX + ArPnt4(0) : BasePoint(1) = StPosY + ArPnt4(1) + sTextH * 0.2
            With Acad
                .ActiveDocument.ModelSpace.AddText(stCadNumStr, BasePoint, sTextH)
            End With


        End With

        ' Leaves before the EXERR label so that a successful run does not close the form again or
        ' show the error box.
        Exit Sub


EXERR:

        ' Shown for every failure after the handler is set, once the pick prompt is closed. The
        ' drawing keeps whatever was added before the error.
        Form9.Close()
        MessageBox.Show("出力エラーです。画面は度１度のみクリックして下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Exit Sub

    End Sub

End Class
