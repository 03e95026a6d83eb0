''' <summary>
''' Builds the geometry and label text for a drawing made of several repeated parts: a centroid
''' helper, callout labels with a two-segment leader, the framed boxes those labels sit in, stacked
''' profile rows of trapezoids drawn from segment heights, and tables with one row per segment.
''' Every routine reads module-level inputs (text sizes siTxtTypeH and siTxtTypeW, the scale iScale,
''' HghtScale, the segment arrays stTrape to stTrape3) and writes into module-level result
''' structures instead of returning values. The numbered variants repeat the same layout for the
''' segment sets stTrape1, stTrape2 and stTrape3. Sets 2 and 3 are placed below the set before them
''' by using that set's last row pitch, so ToueiMake1, ToueiMake2 and ToueiMake3 must run in that
''' order, and TableMake2 and TableMake3 need the pitch values those calls return.
''' </summary>
Module ModelWork
    ''' <summary>
    ''' Returns the arithmetic mean of all vertices as a Point. The X and Y sums are kept in Doubles
    ''' and divided by the vertex count, so a triangle (0,0), (6,0), (0,3) gives (2,1).
    ''' </summary>
    Public Function FocusPntMake(ByVal stPolyline() As Point) As Point
        Dim I As Integer, UBnd As Integer, TtlPtX As Double = 0, TtlPtY As Double = 0
        ' UBound gives the last index, so UBnd + 1 below is the number of vertices. The array must
        ' hold at least one point for that divisor to be non-zero.
        UBnd = UBound(stPolyline)
        For I = 0 To UBnd
            TtlPtX = TtlPtX + stPolyline(I).ptX
            TtlPtY = TtlPtY + stPolyline(I).ptY
        Next
        ' A closed polyline that repeats its first vertex as its last will count that vertex
        ' twice, which pulls the result toward it.
        FocusPntMake.ptX = TtlPtX / (UBnd + 1)
        FocusPntMake.ptY = TtlPtY / (UBnd + 1)
    End Function
    ''' <summary>
    ''' Fills stMidashi(i) with a callout: a box position, a two-segment leader and the number and
    ''' level strings. Type picks the quadrant: T or B for the sign of Y, R or L for the sign of X.
    ''' tms multiplies both X and Y offsets. stMidashi(i) must already exist and TblFlag must have
    ''' index i; only the leader array inside the element is resized here.
    ''' </summary>
    Sub MidashiMake(ByVal Type As String, ByVal i As Integer, ByVal tms As Integer)
        ' X offsets scale by a third of siTxtTypeW and Y offsets by a third of siTxtTypeH, so
        ' every constant below is a count of those units.
        Dim LtrW As Double = siTxtTypeH / 3
        Dim LtrH As Double = siTxtTypeW / 3
        ' Gives each callout exactly two leader segments, indexes 0 and 1, and discards any
        ' segments the element held before.
        ReDim stMidashi(i).Hikid(1)
        Dim sumX As Double = 0
        Dim sumY As Double = 0
        ' All points are offsets from the leader start at (0,0). With tms = 1, TR runs a diagonal
        ' to (6,12), then a horizontal to (10,12), and places the box at (10,8). The box built by
        ' MBoxMake is 20 wide and 8 tall, so it spans X 10 to 30 and Y 8 to 16, and the leader
        ' meets its left edge at mid-height.
        Select Case Type
            Case "TR"
                stMidashi(i).BoxPst.ptX = 10 * LtrH * tms
                stMidashi(i).BoxPst.ptY = (8 + sumY) * LtrW * tms
                stMidashi(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi(i).Hikid(0).EnPoint.ptX = 6 * LtrH * tms
                stMidashi(i).Hikid(0).EnPoint.ptY = 12 * LtrW * tms
                ' The second segment starts where the first one ends, so the two segments form one
                ' continuous bent line.
                stMidashi(i).Hikid(1).StPoint.ptX = 6 * LtrH * tms
                stMidashi(i).Hikid(1).StPoint.ptY = 12 * LtrW * tms
                stMidashi(i).Hikid(1).EnPoint.ptX = 10 * LtrH * tms
                stMidashi(i).Hikid(1).EnPoint.ptY = 12 * LtrW * tms
            ' BR mirrors TR in Y. The leader ends at (10,-12), and the box origin sits at Y -16,
            ' so the box spans Y -16 to -8 and is again centred on the leader end.
            Case "BR"
                stMidashi(i).BoxPst.ptX = 10 * LtrH * tms
                stMidashi(i).BoxPst.ptY = (16 - sumY) * LtrW * -1 * tms
                stMidashi(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi(i).Hikid(0).EnPoint.ptX = 6 * LtrH * tms
                stMidashi(i).Hikid(0).EnPoint.ptY = -12 * LtrW * tms
                stMidashi(i).Hikid(1).StPoint.ptX = 6 * LtrH * tms
                stMidashi(i).Hikid(1).StPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi(i).Hikid(1).EnPoint.ptX = 10 * LtrH * tms
                stMidashi(i).Hikid(1).EnPoint.ptY = 12 * LtrW * -1 * tms
            ' BL mirrors TR in both axes. The box origin is at X -30, so a 20-wide box spans X -30
            ' to -10 and its right edge meets the leader end at X -10.
            Case "BL"
                stMidashi(i).BoxPst.ptX = (30 - sumX) * LtrH * -1 * tms
                stMidashi(i).BoxPst.ptY = (16 - sumY) * LtrW * -1 * tms
                stMidashi(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi(i).Hikid(0).EnPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi(i).Hikid(0).EnPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi(i).Hikid(1).StPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi(i).Hikid(1).StPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi(i).Hikid(1).EnPoint.ptX = 10 * LtrH * -1 * tms
                stMidashi(i).Hikid(1).EnPoint.ptY = 12 * LtrW * -1 * tms
            ' TL mirrors TR in X only. The box again spans X -30 to -10 and sits above the origin,
            ' from Y 8 to 16.
            Case "TL"
                stMidashi(i).BoxPst.ptX = (30 - sumX) * LtrH * -1 * tms
                stMidashi(i).BoxPst.ptY = (8 + sumY) * LtrW * tms
                stMidashi(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi(i).Hikid(0).EnPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi(i).Hikid(0).EnPoint.ptY = 12 * LtrW * tms
                stMidashi(i).Hikid(1).StPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi(i).Hikid(1).StPoint.ptY = 12 * LtrW * tms
                stMidashi(i).Hikid(1).EnPoint.ptX = 10 * LtrH * -1 * tms
                stMidashi(i).Hikid(1).EnPoint.ptY = 12 * LtrW * tms
        End Select
        ' The label number is one-based and zero-padded to two digits, so i = 0 shows "01" and i =
        ' 11 shows "12".
        stMidashi(i).NumStr = Format(i + 1, "00") '支番
        ' Hght1 is shown as it is, without scaling, to three decimals. The arrays this uses
        ' (Hght1, Hght2, TblFlag) must have index i.
        stMidashi(i).Lvl1Str = Format(Hght1(i), "0.000")  '標高
        ' TblFlag(i) records which case applied. It is 0 when two different levels are shown and 1
        ' when the second line holds only a placeholder.
        If Hght1(i) <> Hght2(i) Then '上下の標高が異なる場合下を追加
            stMidashi(i).Lvl2Str = Format(Hght2(i), "0.000")
            TblFlag(i) = 0
        Else
            ' When the two levels match, the second line holds a full-width space and a dash
            ' instead of a repeated number.
            stMidashi(i).Lvl2Str = "　―"
            TblFlag(i) = 1
        End If
    End Sub
    ''' <summary>
    ''' Same callout geometry as MidashiMake, written into stMidashi1(i), but the levels come from
    ''' the segment set stTrape1. Callout i marks the joint where segment i-1 ends and segment i
    ''' starts. stTrape1 must hold at least one element, and TblFlag1 must have index i.
    ''' </summary>
    Sub MidashiMake1(ByVal Type As String, ByVal i As Integer, ByVal tms As Integer)
        Dim LtrW As Double = siTxtTypeH / 3
        Dim LtrH As Double = siTxtTypeW / 3
        ReDim stMidashi1(i).Hikid(1)
        Dim sumX As Double = 0
        Dim sumY As Double = 0
        Select Case Type
            Case "TR"
                stMidashi1(i).BoxPst.ptX = 10 * LtrH * tms
                stMidashi1(i).BoxPst.ptY = (8 + sumY) * LtrW * tms
                stMidashi1(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi1(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi1(i).Hikid(0).EnPoint.ptX = 6 * LtrH * tms
                stMidashi1(i).Hikid(0).EnPoint.ptY = 12 * LtrW * tms
                stMidashi1(i).Hikid(1).StPoint.ptX = 6 * LtrH * tms
                stMidashi1(i).Hikid(1).StPoint.ptY = 12 * LtrW * tms
                stMidashi1(i).Hikid(1).EnPoint.ptX = 10 * LtrH * tms
                stMidashi1(i).Hikid(1).EnPoint.ptY = 12 * LtrW * tms
            Case "BR"
                stMidashi1(i).BoxPst.ptX = 10 * LtrH * tms
                stMidashi1(i).BoxPst.ptY = (16 - sumY) * LtrW * -1 * tms
                stMidashi1(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi1(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi1(i).Hikid(0).EnPoint.ptX = 6 * LtrH * tms
                stMidashi1(i).Hikid(0).EnPoint.ptY = -12 * LtrW * tms
                stMidashi1(i).Hikid(1).StPoint.ptX = 6 * LtrH * tms
                stMidashi1(i).Hikid(1).StPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi1(i).Hikid(1).EnPoint.ptX = 10 * LtrH * tms
                stMidashi1(i).Hikid(1).EnPoint.ptY = 12 * LtrW * -1 * tms
            Case "BL"
                stMidashi1(i).BoxPst.ptX = (30 - sumX) * LtrH * -1 * tms
                stMidashi1(i).BoxPst.ptY = (16 - sumY) * LtrW * -1 * tms
                stMidashi1(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi1(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi1(i).Hikid(0).EnPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi1(i).Hikid(0).EnPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi1(i).Hikid(1).StPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi1(i).Hikid(1).StPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi1(i).Hikid(1).EnPoint.ptX = 10 * LtrH * -1 * tms
                stMidashi1(i).Hikid(1).EnPoint.ptY = 12 * LtrW * -1 * tms
            Case "TL"
                stMidashi1(i).BoxPst.ptX = (30 - sumX) * LtrH * -1 * tms
                stMidashi1(i).BoxPst.ptY = (8 + sumY) * LtrW * tms
                stMidashi1(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi1(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi1(i).Hikid(0).EnPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi1(i).Hikid(0).EnPoint.ptY = 12 * LtrW * tms
                stMidashi1(i).Hikid(1).StPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi1(i).Hikid(1).StPoint.ptY = 12 * LtrW * tms
                stMidashi1(i).Hikid(1).EnPoint.ptX = 10 * LtrH * -1 * tms
                stMidashi1(i).Hikid(1).EnPoint.ptY = 12 * LtrW * tms
        End Select
        stMidashi1(i).NumStr = Format(i + 1, "00") '支番
        ' Callout 0 wraps around: its upper level is the end height of the last segment, so the
        ' segment list is read as a closed loop. Heights are divided by 1000 before formatting, so
        ' an EnHgt of 1250 shows as "1.250".
        If i = 0 Then
            stMidashi1(i).Lvl1Str = Format(stTrape1(UBound(stTrape1)).EnHgt / 1000, "0.000") '標高
            ' With three segments, callout 0 compares stTrape1(2).EnHgt with stTrape1(0).StHgt. A
            ' mismatch shows both heights and sets TblFlag1(0) to 0.
            If stTrape1(UBound(stTrape1)).EnHgt <> stTrape1(0).StHgt Then '上下の標高が異なる場合下を追加
                stMidashi1(i).Lvl2Str = Format(stTrape1(0).StHgt / 1000, "0.000")
                TblFlag1(i) = 0
            Else
                stMidashi1(i).Lvl2Str = "　―"
                TblFlag1(i) = 1
            End If
        ElseIf i <> 0 Then
            ' For i > 0 the upper level is the end height of the previous segment and the lower
            ' level is the start height of this segment. For example, i = 2 compares
            ' stTrape1(1).EnHgt with stTrape1(2).StHgt.
            stMidashi1(i).Lvl1Str = Format(stTrape1(i - 1).EnHgt / 1000, "0.000") '標高
            If stTrape1(i - 1).EnHgt <> stTrape1(i).StHgt Then '上下の標高が異なる場合下を追加
                stMidashi1(i).Lvl2Str = Format(stTrape1(i).StHgt / 1000, "0.000")
                TblFlag1(i) = 0
            Else
                stMidashi1(i).Lvl2Str = "　―"
                TblFlag1(i) = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' A variant of MidashiMake1 for stMidashi2, with levels from stTrape2 and flags in TblFlag2.
    ''' Here tms scales only the Y offsets, and the X offsets keep their tms = 1 values.
    ''' </summary>
    Sub MidashiMake2(ByVal Type As String, ByVal i As Integer, ByVal tms As Integer)
        Dim LtrW As Double = siTxtTypeH / 3
        Dim LtrH As Double = siTxtTypeW / 3
        ReDim stMidashi2(i).Hikid(1)
        Dim sumX As Double, sumY As Double
        ' sumY moves the box origin along Y when tms is not 1. With tms = 2, TR puts the box at Y
        ' (8+2)*2 = 20. The box then spans 20 to 28 and is centred on the leader end at Y 24.
        If tms = 1 Then
            sumX = 0 : sumY = 0
        Else
            ' For BR with tms = 2 the box origin becomes (16-2)*-1*2 = -28. The box spans -28 to
            ' -20, which is centred on the leader end at -24.
            sumX = 0 : sumY = 2
        End If
        Select Case Type
            Case "TR"
                ' No tms factor on X: the box always starts 10 units right of the origin and the
                ' leader always ends at X 10.
                stMidashi2(i).BoxPst.ptX = 10 * LtrH
                stMidashi2(i).BoxPst.ptY = (8 + sumY) * LtrW * tms
                stMidashi2(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi2(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi2(i).Hikid(0).EnPoint.ptX = 6 * LtrH
                stMidashi2(i).Hikid(0).EnPoint.ptY = 12 * LtrW * tms
                stMidashi2(i).Hikid(1).StPoint.ptX = 6 * LtrH
                stMidashi2(i).Hikid(1).StPoint.ptY = 12 * LtrW * tms
                stMidashi2(i).Hikid(1).EnPoint.ptX = 10 * LtrH
                stMidashi2(i).Hikid(1).EnPoint.ptY = 12 * LtrW * tms
            Case "BR"
                stMidashi2(i).BoxPst.ptX = 10 * LtrH
                stMidashi2(i).BoxPst.ptY = (16 - sumY) * LtrW * -1 * tms
                stMidashi2(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi2(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi2(i).Hikid(0).EnPoint.ptX = 6 * LtrH
                stMidashi2(i).Hikid(0).EnPoint.ptY = -12 * LtrW * tms
                stMidashi2(i).Hikid(1).StPoint.ptX = 6 * LtrH
                stMidashi2(i).Hikid(1).StPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi2(i).Hikid(1).EnPoint.ptX = 10 * LtrH
                stMidashi2(i).Hikid(1).EnPoint.ptY = 12 * LtrW * -1 * tms
            Case "BL"
                ' For the left cases X is fixed at -30. sumX is always 0 here, so it has no
                ' effect.
                stMidashi2(i).BoxPst.ptX = (30 - sumX) * LtrH * -1
                stMidashi2(i).BoxPst.ptY = (16 - sumY) * LtrW * -1 * tms
                stMidashi2(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi2(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi2(i).Hikid(0).EnPoint.ptX = 6 * LtrH * -1
                stMidashi2(i).Hikid(0).EnPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi2(i).Hikid(1).StPoint.ptX = 6 * LtrH * -1
                stMidashi2(i).Hikid(1).StPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi2(i).Hikid(1).EnPoint.ptX = 10 * LtrH * -1
                stMidashi2(i).Hikid(1).EnPoint.ptY = 12 * LtrW * -1 * tms
            Case "TL"
                stMidashi2(i).BoxPst.ptX = (30 - sumX) * LtrH * -1
                stMidashi2(i).BoxPst.ptY = (8 + sumY) * LtrW * tms
                stMidashi2(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi2(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi2(i).Hikid(0).EnPoint.ptX = 6 * LtrH * -1
                stMidashi2(i).Hikid(0).EnPoint.ptY = 12 * LtrW * tms
                stMidashi2(i).Hikid(1).StPoint.ptX = 6 * LtrH * -1
                stMidashi2(i).Hikid(1).StPoint.ptY = 12 * LtrW * tms
                stMidashi2(i).Hikid(1).EnPoint.ptX = 10 * LtrH * -1
                stMidashi2(i).Hikid(1).EnPoint.ptY = 12 * LtrW * tms
        End Select
        ' Label text follows the same wrap-around rule as MidashiMake1, applied to stTrape2:
        ' callout 0 pairs the last segment's end height with segment 0's start height.
        stMidashi2(i).NumStr = Format(i + 1, "00") '支番
        If i = 0 Then
            stMidashi2(i).Lvl1Str = Format(stTrape2(UBound(stTrape2)).EnHgt / 1000, "0.000") '標高
            If stTrape2(UBound(stTrape2)).EnHgt <> stTrape2(0).StHgt Then '上下の標高が異なる場合下を追加
                stMidashi2(i).Lvl2Str = Format(stTrape2(0).StHgt / 1000, "0.000")
                TblFlag2(i) = 0
            Else
                stMidashi2(i).Lvl2Str = "　―"
                TblFlag2(i) = 1
            End If
        ElseIf i <> 0 Then
            stMidashi2(i).Lvl1Str = Format(stTrape2(i - 1).EnHgt / 1000, "0.000") '標高
            If stTrape2(i - 1).EnHgt <> stTrape2(i).StHgt Then '上下の標高が異なる場合下を追加
                stMidashi2(i).Lvl2Str = Format(stTrape2(i).StHgt / 1000, "0.000")
                TblFlag2(i) = 0
            Else
                stMidashi2(i).Lvl2Str = "　―"
                TblFlag2(i) = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' A copy of MidashiMake1 for stMidashi3, with levels from stTrape3 and flags in TblFlag3. tms
    ''' scales both X and Y, and sumX and sumY stay 0.
    ''' </summary>
    Sub MidashiMake3(ByVal Type As String, ByVal i As Integer, ByVal tms As Integer)
        Dim LtrW As Double = siTxtTypeH / 3
        Dim LtrH As Double = siTxtTypeW / 3
        ReDim stMidashi3(i).Hikid(1)
        Dim sumX As Double = 0
        Dim sumY As Double = 0
        Select Case Type
            Case "TR"
                stMidashi3(i).BoxPst.ptX = 10 * LtrH * tms
                stMidashi3(i).BoxPst.ptY = (8 + sumY) * LtrW * tms
                stMidashi3(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi3(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi3(i).Hikid(0).EnPoint.ptX = 6 * LtrH * tms
                stMidashi3(i).Hikid(0).EnPoint.ptY = 12 * LtrW * tms
                stMidashi3(i).Hikid(1).StPoint.ptX = 6 * LtrH * tms
                stMidashi3(i).Hikid(1).StPoint.ptY = 12 * LtrW * tms
                stMidashi3(i).Hikid(1).EnPoint.ptX = 10 * LtrH * tms
                stMidashi3(i).Hikid(1).EnPoint.ptY = 12 * LtrW * tms
            Case "BR"
                stMidashi3(i).BoxPst.ptX = 10 * LtrH * tms
                stMidashi3(i).BoxPst.ptY = (16 - sumY) * LtrW * -1 * tms
                stMidashi3(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi3(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi3(i).Hikid(0).EnPoint.ptX = 6 * LtrH * tms
                stMidashi3(i).Hikid(0).EnPoint.ptY = -12 * LtrW * tms
                stMidashi3(i).Hikid(1).StPoint.ptX = 6 * LtrH * tms
                stMidashi3(i).Hikid(1).StPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi3(i).Hikid(1).EnPoint.ptX = 10 * LtrH * tms
                stMidashi3(i).Hikid(1).EnPoint.ptY = 12 * LtrW * -1 * tms
            Case "BL"
                stMidashi3(i).BoxPst.ptX = (30 - sumX) * LtrH * -1 * tms
                stMidashi3(i).BoxPst.ptY = (16 - sumY) * LtrW * -1 * tms
                stMidashi3(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi3(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi3(i).Hikid(0).EnPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi3(i).Hikid(0).EnPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi3(i).Hikid(1).StPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi3(i).Hikid(1).StPoint.ptY = 12 * LtrW * -1 * tms
                stMidashi3(i).Hikid(1).EnPoint.ptX = 10 * LtrH * -1 * tms
                stMidashi3(i).Hikid(1).EnPoint.ptY = 12 * LtrW * -1 * tms
            Case "TL"
                stMidashi3(i).BoxPst.ptX = (30 - sumX) * LtrH * -1 * tms
                stMidashi3(i).BoxPst.ptY = (8 + sumY) * LtrW * tms
                stMidashi3(i).Hikid(0).StPoint.ptX = 0 * LtrH
                stMidashi3(i).Hikid(0).StPoint.ptY = 0 * LtrW
                stMidashi3(i).Hikid(0).EnPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi3(i).Hikid(0).EnPoint.ptY = 12 * LtrW * tms
                stMidashi3(i).Hikid(1).StPoint.ptX = 6 * LtrH * -1 * tms
                stMidashi3(i).Hikid(1).StPoint.ptY = 12 * LtrW * tms
                stMidashi3(i).Hikid(1).EnPoint.ptX = 10 * LtrH * -1 * tms
                stMidashi3(i).Hikid(1).EnPoint.ptY = 12 * LtrW * tms
        End Select
        stMidashi3(i).NumStr = Format(i + 1, "00") '支番
        ' stTrape3 must hold at least one element. Callout 0 reads its last element and callout i
        ' reads elements i-1 and i.
        If i = 0 Then
            stMidashi3(i).Lvl1Str = Format(stTrape3(UBound(stTrape3)).EnHgt / 1000, "0.000") '標高
            If stTrape3(UBound(stTrape3)).EnHgt <> stTrape3(0).StHgt Then '上下の標高が異なる場合下を追加
                stMidashi3(i).Lvl2Str = Format(stTrape3(0).StHgt / 1000, "0.000")
                TblFlag3(i) = 0
            Else
                stMidashi3(i).Lvl2Str = "　―"
                TblFlag3(i) = 1
            End If
        ElseIf i <> 0 Then
            stMidashi3(i).Lvl1Str = Format(stTrape3(i - 1).EnHgt / 1000, "0.000") '標高
            If stTrape3(i - 1).EnHgt <> stTrape3(i).StHgt Then '上下の標高が異なる場合下を追加
                stMidashi3(i).Lvl2Str = Format(stTrape3(i).StHgt / 1000, "0.000")
                TblFlag3(i) = 0
            Else
                stMidashi3(i).Lvl2Str = "　―"
                TblFlag3(i) = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the two box templates that callouts place at BoxPst. stMBox has a number cell and two
    ''' level cells. stMBox2 is the top half only, with a number cell and one level cell. All values
    ''' are offsets from the box's lower-left corner, in thirds of the text width (X) and height
    ''' (Y).
    ''' </summary>
    Sub MBoxMake()
        Dim LtrW As Double = siTxtTypeH / 3
        Dim LtrH As Double = siTxtTypeW / 3
        ' Text anchors sit 0.4 units above a cell's lower line. The number sits at Y 2.4, so it is
        ' roughly centred in the full 8-unit height.
        stMBox.NumPst.ptX = 1.5 * LtrH
        stMBox.NumPst.ptY = 2.4 * LtrW
        ' Lvl1 goes in the upper right cell (Y 4 to 8) and Lvl2 in the lower right cell (Y 0 to
        ' 4). Both start 2.5 units past the divider at X 6.
        stMBox.Lvl1Pst.ptX = 8.5 * LtrH
        stMBox.Lvl1Pst.ptY = 4.4 * LtrW
        stMBox.Lvl2Pst.ptX = 8.5 * LtrH
        stMBox.Lvl2Pst.ptY = 0.4 * LtrW
        ' The four outline segments run from (0,0) up to (0,8), across to (20,8), down to (20,0)
        ' and back to the start, closing a 20 by 8 rectangle.
        ReDim stMBox.Box(3)
        stMBox.Box(0).StPoint.ptX = 0 * LtrH : stMBox.Box(0).StPoint.ptY = 0 * LtrW
        stMBox.Box(0).EnPoint.ptX = 0 * LtrH : stMBox.Box(0).EnPoint.ptY = 8 * LtrW
        stMBox.Box(1).StPoint.ptX = 0 * LtrH : stMBox.Box(1).StPoint.ptY = 8 * LtrW
        stMBox.Box(1).EnPoint.ptX = 20 * LtrH : stMBox.Box(1).EnPoint.ptY = 8 * LtrW
        stMBox.Box(2).StPoint.ptX = 20 * LtrH : stMBox.Box(2).StPoint.ptY = 8 * LtrW
        stMBox.Box(2).EnPoint.ptX = 20 * LtrH : stMBox.Box(2).EnPoint.ptY = 0 * LtrW
        stMBox.Box(3).StPoint.ptX = 20 * LtrH : stMBox.Box(3).StPoint.ptY = 0 * LtrW
        stMBox.Box(3).EnPoint.ptX = 0 * LtrH : stMBox.Box(3).EnPoint.ptY = 0 * LtrW
        ' Two dividers: Sikir(0) is a vertical line at X 6 over the full height, and Sikir(1) is a
        ' horizontal line at Y 4 that splits only the right part.
        ReDim stMBox.Sikir(1)
        stMBox.Sikir(0).StPoint.ptX = 6 * LtrH : stMBox.Sikir(0).StPoint.ptY = 0 * LtrW
        stMBox.Sikir(0).EnPoint.ptX = 6 * LtrH : stMBox.Sikir(0).EnPoint.ptY = 8 * LtrW
        stMBox.Sikir(1).StPoint.ptX = 6 * LtrH : stMBox.Sikir(1).StPoint.ptY = 4 * LtrW
        stMBox.Sikir(1).EnPoint.ptX = 20 * LtrH : stMBox.Sikir(1).EnPoint.ptY = 4 * LtrW

        ' stMBox2 is the upper half of stMBox, a 20 by 4 frame from Y 4 to 8. Its number and level
        ' anchors both sit at Y 4.4. Its Lvl2Pst is not set here.
        stMBox2.NumPst.ptX = 1.5 * LtrH
        stMBox2.NumPst.ptY = 4.4 * LtrW
        stMBox2.Lvl1Pst.ptX = 8.5 * LtrH
        stMBox2.Lvl1Pst.ptY = 4.4 * LtrW
        ' Outline corners are (0,4), (0,8), (20,8) and (20,4), so the box keeps the same top edge
        ' as stMBox.
        ReDim stMBox2.Box(3)
        stMBox2.Box(0).StPoint.ptX = 0 * LtrH : stMBox2.Box(0).StPoint.ptY = 4 * LtrW
        stMBox2.Box(0).EnPoint.ptX = 0 * LtrH : stMBox2.Box(0).EnPoint.ptY = 8 * LtrW
        stMBox2.Box(1).StPoint.ptX = 0 * LtrH : stMBox2.Box(1).StPoint.ptY = 8 * LtrW
        stMBox2.Box(1).EnPoint.ptX = 20 * LtrH : stMBox2.Box(1).EnPoint.ptY = 8 * LtrW
        stMBox2.Box(2).StPoint.ptX = 20 * LtrH : stMBox2.Box(2).StPoint.ptY = 8 * LtrW
        stMBox2.Box(2).EnPoint.ptX = 20 * LtrH : stMBox2.Box(2).EnPoint.ptY = 4 * LtrW
        stMBox2.Box(3).StPoint.ptX = 20 * LtrH : stMBox2.Box(3).StPoint.ptY = 4 * LtrW
        stMBox2.Box(3).EnPoint.ptX = 0 * LtrH : stMBox2.Box(3).EnPoint.ptY = 4 * LtrW
        ReDim stMBox2.Sikir(1)
        ' Only one divider is allocated, the vertical at X 6. The level cell is not split.
        stMBox2.Sikir(0).StPoint.ptX = 6 * LtrH : stMBox2.Sikir(0).StPoint.ptY = 4 * LtrW
        stMBox2.Sikir(0).EnPoint.ptX = 6 * LtrH : stMBox2.Sikir(0).EnPoint.ptY = 8 * LtrW
    End Sub

    ''' <summary>
    ''' Fills stTouei with one profile row per segment of stTrape. Each row has a short ground line,
    ''' a trapezoid from ground level to the start and end heights, and a dimension line with end
    ''' ticks under the segment length. Rows stack downward: LstPtch is the running distance from
    ''' the first row's ground line, and each step is based on the previous segment's lowest point
    ''' and this segment's highest point. Y values are -LstPtch plus height times HghtScale, and X
    ''' values use the text sizes divided by iScale.
    ''' </summary>
    Sub ToueiMake()
        Dim UBnd As Integer
        UBnd = UBound(stTrape)
        ReDim stTouei(UBnd)
        Dim i As Integer
        ' The trapezoids start at the width of 5 text characters plus 1.5 text heights, converted
        ' to model units by dividing by iScale.
        Dim StPtX As Double = siTxtTypeW * 5 / iScale + siTxtTypeH * 1.5 / iScale
        ' StPtGL, six text heights in model units, is the fixed gap between stacked rows and the
        ' base unit for the dimension offsets.
        Dim StPtGL As Double = siTxtTypeH * 6 / iScale
        ' Starting at -StPtGL cancels the StPtGL added on the first pass, so row 0 sits at LstPtch
        ' 0.
        Dim LstPtch As Double = StPtGL * -1
        Dim Hght As Double, TopHght As Double, MaxHght As Double
        For i = 0 To UBnd
            ' Hght starts at 0 and only goes lower, so it becomes the most negative of the
            ' previous segment's two heights, or 0 if neither is below zero. MaxHght starts at 0
            ' and only goes higher, so it becomes the greater of this segment's positive heights,
            ' or 0.
            Hght = 0 : MaxHght = 0
            ' Row 0 has no previous segment, so both values stay 0.
            If i <> 0 Then
                If Hght > stTrape(i - 1).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                    Hght = stTrape(i - 1).StHgt
                End If
                If Hght > stTrape(i - 1).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                    Hght = stTrape(i - 1).EnHgt
                End If
                If MaxHght < stTrape(i).StHgt Then '始点側の地盤高で数値の一番大きい物を選択
                    MaxHght = stTrape(i).StHgt
                End If
                If MaxHght < stTrape(i).EnHgt Then '終点側の地盤高で数値の一番大きい物を選択
                    MaxHght = stTrape(i).EnHgt
                End If
            End If
            ' Both extents are turned into distances before they are added, so each one adds to
            ' the spacing.
            Hght = Math.Abs(Hght)
            MaxHght = Math.Abs(MaxHght)
            ' The step is the depth of the previous row below its ground line, plus the fixed gap,
            ' plus the height of this row above its ground line. Example: previous heights -2 and
            ' -3, current heights 1 and 4, HghtScale 1 and StPtGL 0.5 give a step of 3 + 0.5 + 4 =
            ' 7.5.
            LstPtch = LstPtch + (Hght * HghtScale) + StPtGL + (MaxHght * HghtScale)

            ' TopHght is the lower of this segment's heights capped at 0, so the dimension line
            ' below always clears the deepest point of the trapezoid and the ground line.
            TopHght = 0
            If TopHght > stTrape(i).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                TopHght = stTrape(i).StHgt
            End If
            If TopHght > stTrape(i).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                TopHght = stTrape(i).EnHgt
            End If

            ' The ground line runs from X 0 and stops 1.25 text heights (in model units) short of
            ' where the trapezoid starts, leaving a gap before the shape.
            stTouei(i).GL_Line.StPoint.ptX = 0 : stTouei(i).GL_Line.StPoint.ptY = 0 - LstPtch
            stTouei(i).GL_Line.EnPoint.ptX = StPtX - siTxtTypeH * 1.25 / iScale : stTouei(i).GL_Line.EnPoint.ptY = 0 - LstPtch
            ' Square holds four segments: a vertical at the start up to StHgt, a vertical at the
            ' end up to EnHgt, the base along the ground line, and the slanted side joining the
            ' two heights. Together they close the trapezoid.
            ReDim stTouei(i).Square(3)
            stTouei(i).Square(0).StPoint.ptX = StPtX : stTouei(i).Square(0).StPoint.ptY = 0 - LstPtch
            stTouei(i).Square(0).EnPoint.ptX = StPtX : stTouei(i).Square(0).EnPoint.ptY = (stTrape(i).StHgt * HghtScale) - LstPtch
            ' Lngth is added to X directly, without the iScale division used for the text-based
            ' offsets.
            stTouei(i).Square(1).StPoint.ptX = StPtX + stTrape(i).Lngth : stTouei(i).Square(1).StPoint.ptY = 0 - LstPtch
            stTouei(i).Square(1).EnPoint.ptX = StPtX + stTrape(i).Lngth : stTouei(i).Square(1).EnPoint.ptY = (stTrape(i).EnHgt * HghtScale) - LstPtch
            stTouei(i).Square(2).StPoint.ptX = StPtX : stTouei(i).Square(2).StPoint.ptY = 0 - LstPtch
            stTouei(i).Square(2).EnPoint.ptX = StPtX + stTrape(i).Lngth : stTouei(i).Square(2).EnPoint.ptY = 0 - LstPtch
            ' This side joins the tops of the two verticals, so it slopes whenever StHgt and EnHgt
            ' differ.
            stTouei(i).Square(3).StPoint.ptX = StPtX : stTouei(i).Square(3).StPoint.ptY = (stTrape(i).StHgt * HghtScale) - LstPtch
            stTouei(i).Square(3).EnPoint.ptX = StPtX + stTrape(i).Lngth : stTouei(i).Square(3).EnPoint.ptY = (stTrape(i).EnHgt * HghtScale) - LstPtch
            ' The dimension line lies 0.4·StPtGL below TopHght·HghtScale and spans the full
            ' segment length.
            stTouei(i).SunpMain.StPoint.ptX = StPtX : stTouei(i).SunpMain.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei(i).SunpMain.EnPoint.ptX = StPtX + stTrape(i).Lngth : stTouei(i).SunpMain.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            ' The end ticks rise from the dimension line to 0.15·StPtGL below TopHght, so each
            ' tick is 0.25·StPtGL long.
            stTouei(i).SunpSubS.StPoint.ptX = StPtX : stTouei(i).SunpSubS.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei(i).SunpSubS.EnPoint.ptX = StPtX : stTouei(i).SunpSubS.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.15) - LstPtch
            stTouei(i).SunpSubE.StPoint.ptX = StPtX + stTrape(i).Lngth : stTouei(i).SunpSubE.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei(i).SunpSubE.EnPoint.ptX = StPtX + stTrape(i).Lngth : stTouei(i).SunpSubE.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.15) - LstPtch
        Next
    End Sub

    ''' <summary>
    ''' The same row layout as ToueiMake, built from stTrape1 into stTouei1. Through ByRef, LstPtch1
    ''' returns the pitch of the last row, which ToueiMake2 and TableMake2 need to place the next
    ''' set below this one.
    ''' </summary>
    Sub ToueiMake1(ByRef LstPtch1 As Double)
        Dim UBnd As Integer
        UBnd = UBound(stTrape1)
        ReDim stTouei1(UBnd)
        Dim i As Integer
        Dim StPtX As Double = siTxtTypeW * 5 / iScale + siTxtTypeH * 1.5 / iScale
        Dim StPtGL As Double = siTxtTypeH * 6 / iScale
        Dim LstPtch As Double = StPtGL * -1
        Dim Hght As Double, TopHght As Double, MaxHght As Double
        For i = 0 To UBnd
            Hght = 0 : MaxHght = 0
            If i <> 0 Then
                If Hght > stTrape1(i - 1).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                    Hght = stTrape1(i - 1).StHgt
                End If
                If Hght > stTrape1(i - 1).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                    Hght = stTrape1(i - 1).EnHgt
                End If
                If MaxHght < stTrape1(i).StHgt Then '始点側の地盤高で数値の一番大きい物を選択
                    MaxHght = stTrape1(i).StHgt
                End If
                If MaxHght < stTrape1(i).EnHgt Then '終点側の地盤高で数値の一番大きい物を選択
                    MaxHght = stTrape1(i).EnHgt
                End If
            End If
            Hght = Math.Abs(Hght)
            MaxHght = Math.Abs(MaxHght)
            LstPtch = LstPtch + (Hght * HghtScale) + StPtGL + (MaxHght * HghtScale)
            ' Copied on every pass, so after the loop the caller holds the final row's pitch. If
            ' stTrape1 has one element, that value is 0.
            LstPtch1 = LstPtch

            TopHght = 0
            If TopHght > stTrape1(i).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                TopHght = stTrape1(i).StHgt
            End If
            If TopHght > stTrape1(i).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                TopHght = stTrape1(i).EnHgt
            End If

            stTouei1(i).GL_Line.StPoint.ptX = 0 : stTouei1(i).GL_Line.StPoint.ptY = 0 - LstPtch
            stTouei1(i).GL_Line.EnPoint.ptX = StPtX - siTxtTypeH * 1.25 / iScale : stTouei1(i).GL_Line.EnPoint.ptY = 0 - LstPtch
            ReDim stTouei1(i).Square(3)
            stTouei1(i).Square(0).StPoint.ptX = StPtX : stTouei1(i).Square(0).StPoint.ptY = 0 - LstPtch
            stTouei1(i).Square(0).EnPoint.ptX = StPtX : stTouei1(i).Square(0).EnPoint.ptY = (stTrape1(i).StHgt * HghtScale) - LstPtch
            stTouei1(i).Square(1).StPoint.ptX = StPtX + stTrape1(i).Lngth : stTouei1(i).Square(1).StPoint.ptY = 0 - LstPtch
            stTouei1(i).Square(1).EnPoint.ptX = StPtX + stTrape1(i).Lngth : stTouei1(i).Square(1).EnPoint.ptY = (stTrape1(i).EnHgt * HghtScale) - LstPtch
            stTouei1(i).Square(2).StPoint.ptX = StPtX : stTouei1(i).Square(2).StPoint.ptY = 0 - LstPtch
            stTouei1(i).Square(2).EnPoint.ptX = StPtX + stTrape1(i).Lngth : stTouei1(i).Square(2).EnPoint.ptY = 0 - LstPtch
            stTouei1(i).Square(3).StPoint.ptX = StPtX : stTouei1(i).Square(3).StPoint.ptY = (stTrape1(i).StHgt * HghtScale) - LstPtch
            stTouei1(i).Square(3).EnPoint.ptX = StPtX + stTrape1(i).Lngth : stTouei1(i).Square(3).EnPoint.ptY = (stTrape1(i).EnHgt * HghtScale) - LstPtch
            stTouei1(i).SunpMain.StPoint.ptX = StPtX : stTouei1(i).SunpMain.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei1(i).SunpMain.EnPoint.ptX = StPtX + stTrape1(i).Lngth : stTouei1(i).SunpMain.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei1(i).SunpSubS.StPoint.ptX = StPtX : stTouei1(i).SunpSubS.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei1(i).SunpSubS.EnPoint.ptX = StPtX : stTouei1(i).SunpSubS.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.15) - LstPtch
            stTouei1(i).SunpSubE.StPoint.ptX = StPtX + stTrape1(i).Lngth : stTouei1(i).SunpSubE.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei1(i).SunpSubE.EnPoint.ptX = StPtX + stTrape1(i).Lngth : stTouei1(i).SunpSubE.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.15) - LstPtch
        Next
    End Sub
    ''' <summary>
    ''' Builds stTouei2 from stTrape2, with the stack continuing below the stTrape1 rows. The
    ''' initial pitch adds a gap based on the last stTrape1 segment and the first stTrape2 segment
    ''' to LstPtch1. stTrape1 must already be filled, and LstPtch1 should come from ToueiMake1.
    ''' Through ByRef, LstPtch2 returns this set's last row pitch.
    ''' </summary>
    Sub ToueiMake2(ByVal LstPtch1 As Double, ByRef LstPtch2 As Double)
        Dim UBnd As Integer
        UBnd = UBound(stTrape2)
        ReDim stTouei2(UBnd)
        Dim i As Integer
        Dim StPtX As Double = siTxtTypeW * 5 / iScale + siTxtTypeH * 1.5 / iScale
        Dim StPtGL As Double = siTxtTypeH * 6 / iScale
        Dim LstPtch As Double
        Dim Hght As Double, TopHght As Double, MaxHght As Double
        ' i has not been assigned yet and is still 0, so this block always runs. It takes the most
        ' negative height of the last stTrape1 segment and the highest positive height of the
        ' first stTrape2 segment.
        Hght = 0 : MaxHght = 0
        If i = 0 Then
            If Hght > stTrape1(UBound(stTrape1)).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                Hght = stTrape1(UBound(stTrape1)).StHgt
            End If
            If Hght > stTrape1(UBound(stTrape1)).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                Hght = stTrape1(UBound(stTrape1)).EnHgt
            End If
            If MaxHght < stTrape2(i).StHgt Then '始点側の地盤高で数値の一番大きい物を選択
                MaxHght = stTrape2(i).StHgt
            End If
            If MaxHght < stTrape2(i).EnHgt Then '終点側の地盤高で数値の一番大きい物を選択
                MaxHght = stTrape2(i).EnHgt
            End If
        End If
        Hght = Math.Abs(Hght)
        MaxHght = Math.Abs(MaxHght)
        ' Two StPtGL gaps separate the sets, one more than between rows within a set. Example:
        ' LstPtch1 = 10, extents 2 and 3 at HghtScale 1, StPtGL 0.5 gives 10 + 2 + 0.5 + 3 + 0.5 =
        ' 16.
        LstPtch = LstPtch1 + (Hght * HghtScale) + StPtGL + (MaxHght * HghtScale) + StPtGL
        ' On the first pass Hght and MaxHght reset to 0, so row 0 adds one more StPtGL on top of
        ' the starting pitch before it is drawn.
        For i = 0 To UBnd
            Hght = 0 : MaxHght = 0
            If i <> 0 Then
                If Hght > stTrape2(i - 1).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                    Hght = stTrape2(i - 1).StHgt
                End If
                If Hght > stTrape2(i - 1).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                    Hght = stTrape2(i - 1).EnHgt
                End If
                If MaxHght < stTrape2(i).StHgt Then '始点側の地盤高で数値の一番大きい物を選択
                    MaxHght = stTrape2(i).StHgt
                End If
                If MaxHght < stTrape2(i).EnHgt Then '終点側の地盤高で数値の一番大きい物を選択
                    MaxHght = stTrape2(i).EnHgt
                End If
            End If
            Hght = Math.Abs(Hght)
            MaxHght = Math.Abs(MaxHght)
            LstPtch = LstPtch + (Hght * HghtScale) + StPtGL + (MaxHght * HghtScale)
            ' After the loop, LstPtch2 holds the last row's pitch, which ToueiMake3 and TableMake3
            ' use to continue the stack.
            LstPtch2 = LstPtch

            TopHght = 0
            If TopHght > stTrape2(i).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                TopHght = stTrape2(i).StHgt
            End If
            If TopHght > stTrape2(i).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                TopHght = stTrape2(i).EnHgt
            End If

            stTouei2(i).GL_Line.StPoint.ptX = 0 : stTouei2(i).GL_Line.StPoint.ptY = 0 - LstPtch
            stTouei2(i).GL_Line.EnPoint.ptX = StPtX - siTxtTypeH * 1.25 / iScale : stTouei2(i).GL_Line.EnPoint.ptY = 0 - LstPtch
            ReDim stTouei2(i).Square(3)
            stTouei2(i).Square(0).StPoint.ptX = StPtX : stTouei2(i).Square(0).StPoint.ptY = 0 - LstPtch
            stTouei2(i).Square(0).EnPoint.ptX = StPtX : stTouei2(i).Square(0).EnPoint.ptY = (stTrape2(i).StHgt * HghtScale) - LstPtch
            stTouei2(i).Square(1).StPoint.ptX = StPtX + stTrape2(i).Lngth : stTouei2(i).Square(1).StPoint.ptY = 0 - LstPtch
            stTouei2(i).Square(1).EnPoint.ptX = StPtX + stTrape2(i).Lngth : stTouei2(i).Square(1).EnPoint.ptY = (stTrape2(i).EnHgt * HghtScale) - LstPtch
            stTouei2(i).Square(2).StPoint.ptX = StPtX : stTouei2(i).Square(2).StPoint.ptY = 0 - LstPtch
            stTouei2(i).Square(2).EnPoint.ptX = StPtX + stTrape2(i).Lngth : stTouei2(i).Square(2).EnPoint.ptY = 0 - LstPtch
            stTouei2(i).Square(3).StPoint.ptX = StPtX : stTouei2(i).Square(3).StPoint.ptY = (stTrape2(i).StHgt * HghtScale) - LstPtch
            stTouei2(i).Square(3).EnPoint.ptX = StPtX + stTrape2(i).Lngth : stTouei2(i).Square(3).EnPoint.ptY = (stTrape2(i).EnHgt * HghtScale) - LstPtch
            stTouei2(i).SunpMain.StPoint.ptX = StPtX : stTouei2(i).SunpMain.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei2(i).SunpMain.EnPoint.ptX = StPtX + stTrape2(i).Lngth : stTouei2(i).SunpMain.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei2(i).SunpSubS.StPoint.ptX = StPtX : stTouei2(i).SunpSubS.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei2(i).SunpSubS.EnPoint.ptX = StPtX : stTouei2(i).SunpSubS.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.15) - LstPtch
            stTouei2(i).SunpSubE.StPoint.ptX = StPtX + stTrape2(i).Lngth : stTouei2(i).SunpSubE.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei2(i).SunpSubE.EnPoint.ptX = StPtX + stTrape2(i).Lngth : stTouei2(i).SunpSubE.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.15) - LstPtch
        Next
    End Sub
    ''' <summary>
    ''' Builds stTouei3 from stTrape3, placed below the stTrape2 rows with the same set-to-set
    ''' spacing as ToueiMake2. It needs stTrape2 filled and LstPtch2 from ToueiMake2, and it returns
    ''' no pitch.
    ''' </summary>
    Sub ToueiMake3(ByVal LstPtch2 As Double)
        Dim UBnd As Integer
        UBnd = UBound(stTrape3)
        ReDim stTouei3(UBnd)
        Dim i As Integer
        Dim StPtX As Double = siTxtTypeW * 5 / iScale + siTxtTypeH * 1.5 / iScale
        Dim StPtGL As Double = siTxtTypeH * 6 / iScale
        Dim LstPtch As Double
        Dim Hght As Double, TopHght As Double, MaxHght As Double
        Hght = 0 : MaxHght = 0
        If i = 0 Then
            If Hght > stTrape2(UBound(stTrape2)).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                Hght = stTrape2(UBound(stTrape2)).StHgt
            End If
            If Hght > stTrape2(UBound(stTrape2)).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                Hght = stTrape2(UBound(stTrape2)).EnHgt
            End If
            If MaxHght < stTrape3(i).StHgt Then '始点側の地盤高で数値の一番大きい物を選択
                MaxHght = stTrape3(i).StHgt
            End If
            If MaxHght < stTrape3(i).EnHgt Then '終点側の地盤高で数値の一番大きい物を選択
                MaxHght = stTrape3(i).EnHgt
            End If
        End If
        Hght = Math.Abs(Hght)
        MaxHght = Math.Abs(MaxHght)
        ' As in ToueiMake2, i is still 0 in the block above, so the start pitch always includes
        ' the last stTrape2 segment's depth, the first stTrape3 segment's height and two StPtGL
        ' gaps.
        LstPtch = LstPtch2 + (Hght * HghtScale) + StPtGL + (MaxHght * HghtScale) + StPtGL
        For i = 0 To UBnd
            Hght = 0 : MaxHght = 0
            If i <> 0 Then
                If Hght > stTrape3(i - 1).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                    Hght = stTrape3(i - 1).StHgt
                End If
                If Hght > stTrape3(i - 1).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                    Hght = stTrape3(i - 1).EnHgt
                End If
                If MaxHght < stTrape3(i).StHgt Then '始点側の地盤高で数値の一番大きい物を選択
                    MaxHght = stTrape3(i).StHgt
                End If
                If MaxHght < stTrape3(i).EnHgt Then '終点側の地盤高で数値の一番大きい物を選択
                    MaxHght = stTrape3(i).EnHgt
                End If
            End If
            Hght = Math.Abs(Hght)
            MaxHght = Math.Abs(MaxHght)
            ' Row pitch inside the set grows in the same way as in ToueiMake. LstPtch is local and
            ' is not passed on.
            LstPtch = LstPtch + (Hght * HghtScale) + StPtGL + (MaxHght * HghtScale)

            TopHght = 0
            If TopHght > stTrape3(i).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                TopHght = stTrape3(i).StHgt
            End If
            If TopHght > stTrape3(i).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                TopHght = stTrape3(i).EnHgt
            End If

            stTouei3(i).GL_Line.StPoint.ptX = 0 : stTouei3(i).GL_Line.StPoint.ptY = 0 - LstPtch
            stTouei3(i).GL_Line.EnPoint.ptX = StPtX - siTxtTypeH * 1.25 / iScale : stTouei3(i).GL_Line.EnPoint.ptY = 0 - LstPtch
            ReDim stTouei3(i).Square(3)
            stTouei3(i).Square(0).StPoint.ptX = StPtX : stTouei3(i).Square(0).StPoint.ptY = 0 - LstPtch
            stTouei3(i).Square(0).EnPoint.ptX = StPtX : stTouei3(i).Square(0).EnPoint.ptY = (stTrape3(i).StHgt * HghtScale) - LstPtch
            stTouei3(i).Square(1).StPoint.ptX = StPtX + stTrape3(i).Lngth : stTouei3(i).Square(1).StPoint.ptY = 0 - LstPtch
            stTouei3(i).Square(1).EnPoint.ptX = StPtX + stTrape3(i).Lngth : stTouei3(i).Square(1).EnPoint.ptY = (stTrape3(i).EnHgt * HghtScale) - LstPtch
            stTouei3(i).Square(2).StPoint.ptX = StPtX : stTouei3(i).Square(2).StPoint.ptY = 0 - LstPtch
            stTouei3(i).Square(2).EnPoint.ptX = StPtX + stTrape3(i).Lngth : stTouei3(i).Square(2).EnPoint.ptY = 0 - LstPtch
            stTouei3(i).Square(3).StPoint.ptX = StPtX : stTouei3(i).Square(3).StPoint.ptY = (stTrape3(i).StHgt * HghtScale) - LstPtch
            stTouei3(i).Square(3).EnPoint.ptX = StPtX + stTrape3(i).Lngth : stTouei3(i).Square(3).EnPoint.ptY = (stTrape3(i).EnHgt * HghtScale) - LstPtch
            stTouei3(i).SunpMain.StPoint.ptX = StPtX : stTouei3(i).SunpMain.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei3(i).SunpMain.EnPoint.ptX = StPtX + stTrape3(i).Lngth : stTouei3(i).SunpMain.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei3(i).SunpSubS.StPoint.ptX = StPtX : stTouei3(i).SunpSubS.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei3(i).SunpSubS.EnPoint.ptX = StPtX : stTouei3(i).SunpSubS.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.15) - LstPtch
            stTouei3(i).SunpSubE.StPoint.ptX = StPtX + stTrape3(i).Lngth : stTouei3(i).SunpSubE.StPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.4) - LstPtch
            stTouei3(i).SunpSubE.EnPoint.ptX = StPtX + stTrape3(i).Lngth : stTouei3(i).SunpSubE.EnPoint.ptY = (TopHght * HghtScale) - (StPtGL * 0.15) - LstPtch
        Next
    End Sub

    ''' <summary>
    ''' Lays out the grid lines and text anchors of stTable from stTrape. The table has one header
    ''' band, one band per segment and three total bands, each 4 units tall, stacked downward from Y
    ''' 0. X is counted in thirds of the text width and Y in thirds of the text height, and the text
    ''' size is not divided by iScale. Text anchors sit 0.4 units above the lower line of their
    ''' band.
    ''' </summary>
    Sub TableMake()
        Dim i As Integer, UBnd As Integer
        Dim LtrW As Double = siTxtTypeH / 3 '1.0mmの高さ　評価子
        Dim LtrH As Double = siTxtTypeW / 3
        UBnd = UBound(stTrape)
        ' For u = UBound(stTrape), UBnd = u + 5 gives u + 6 row lines, which bound 1 + (u + 1) + 3
        ' bands. Three segments (u = 2) give UBnd 7 and lines from Y 0 down to -28.
        UBnd = 2 + UBnd + 3
        ReDim stTable.Rows(UBnd)
        ReDim stTable.Columns(3) '列数　4
        ReDim stTable.TopMdsPst(2)  '上段見出し（3箇所）6行目
        ' Five text anchors per segment row, at X 3, 16, 30.5, 80 and 98. The last three share the
        ' wide column from X 30 to 118, which has no divider.
        ReDim stTable.CntnsPst(UBound(stTrape), 4) '1列
        ReDim stTable.BtmSum1Pst(2) '合計１
        ReDim stTable.BtmSum2Pst(2) '合計2
        ReDim stTable.BtmSum3Pst(1) '引抜長
        ' Every row line spans the full width from X 0 to 118, so the band between two lines is 4
        ' units tall.
        For i = 0 To UBnd
            stTable.Rows(i).StPoint.ptX = 0 * LtrH
            stTable.Rows(i).StPoint.ptY = (-4 * i) * LtrW
            stTable.Rows(i).EnPoint.ptX = 118 * LtrH
            stTable.Rows(i).EnPoint.ptY = (-4 * i) * LtrW
        Next
        ' Vertical lines stand at X 0, 14, 30 and 118. All run the full height except the one at X
        ' 14.
        stTable.Columns(0).StPoint.ptX = 0 : stTable.Columns(0).StPoint.ptY = 0
        stTable.Columns(0).EnPoint.ptX = 0 : stTable.Columns(0).EnPoint.ptY = (-4 * UBnd) * LtrW
        stTable.Columns(1).StPoint.ptX = 14 * LtrH : stTable.Columns(1).StPoint.ptY = 0
        ' The line at X 14 stops 8 units, which is two bands, above the bottom, so the last two
        ' total bands have one merged cell from X 0 to 30. BtmSum2Pst(0) and BtmSum3Pst(0) are at
        ' X 6, inside that merged cell.
        stTable.Columns(1).EnPoint.ptX = 14 * LtrH : stTable.Columns(1).EnPoint.ptY = (-4 * UBnd + 8) * LtrW
        stTable.Columns(2).StPoint.ptX = 30 * LtrH : stTable.Columns(2).StPoint.ptY = 0
        stTable.Columns(2).EnPoint.ptX = 30 * LtrH : stTable.Columns(2).EnPoint.ptY = (-4 * UBnd) * LtrW
        stTable.Columns(3).StPoint.ptX = 118 * LtrH : stTable.Columns(3).StPoint.ptY = 0
        stTable.Columns(3).EnPoint.ptX = 118 * LtrH : stTable.Columns(3).EnPoint.ptY = (-4 * UBnd) * LtrW

        '上段見出し設定
        stTable.TopMdsPst(0).ptX = 4 * LtrH : stTable.TopMdsPst(0).ptY = -3.6 * LtrW
        ' Header anchors at Y -3.6 sit 0.4 above the first line below the top, at Y -4.
        stTable.TopMdsPst(1).ptX = 16.5 * LtrH : stTable.TopMdsPst(1).ptY = -3.6 * LtrW
        stTable.TopMdsPst(2).ptX = 67 * LtrH : stTable.TopMdsPst(2).ptY = -3.6 * LtrW

        '内容設定
        For i = 0 To UBound(stTrape)
            ' Segment i takes the band from Y -4(i+1) to -4(i+2). Its text at -7.6 - 4i lies 0.4
            ' above that band's lower line, for example -7.6 for i = 0 and -11.6 for i = 1.
            stTable.CntnsPst(i, 0).ptX = 3 * LtrH : stTable.CntnsPst(i, 0).ptY = (-4 - 4 * i - 3.6) * LtrW
            stTable.CntnsPst(i, 1).ptX = 16 * LtrH : stTable.CntnsPst(i, 1).ptY = (-4 - 4 * i - 3.6) * LtrW
            stTable.CntnsPst(i, 2).ptX = 30.5 * LtrH : stTable.CntnsPst(i, 2).ptY = (-4 - 4 * i - 3.6) * LtrW
            stTable.CntnsPst(i, 3).ptX = 80 * LtrH : stTable.CntnsPst(i, 3).ptY = (-4 - 4 * i - 3.6) * LtrW
            stTable.CntnsPst(i, 4).ptX = 98 * LtrH : stTable.CntnsPst(i, 4).ptY = (-4 - 4 * i - 3.6) * LtrW
        Next

        '下段設定
        stTable.BtmSum1Pst(0).ptX = 4 * LtrH : stTable.BtmSum1Pst(0).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW
        ' The three total bands are the last three. With UBnd 7, the first total is anchored at
        ' -20 + 0.4 = -19.6, the second at -23.6 and the third at -27.6.
        stTable.BtmSum1Pst(1).ptX = 16 * LtrH : stTable.BtmSum1Pst(1).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW
        stTable.BtmSum1Pst(2).ptX = 98 * LtrH : stTable.BtmSum1Pst(2).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW
        stTable.BtmSum2Pst(0).ptX = 6 * LtrH : stTable.BtmSum2Pst(0).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW
        stTable.BtmSum2Pst(1).ptX = 34 * LtrH : stTable.BtmSum2Pst(1).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW
        stTable.BtmSum2Pst(2).ptX = 98 * LtrH : stTable.BtmSum2Pst(2).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW
        stTable.BtmSum3Pst(0).ptX = 6 * LtrH : stTable.BtmSum3Pst(0).ptY = (-4 * UBnd + 0.4) * LtrW
        stTable.BtmSum3Pst(1).ptX = 59 * LtrH : stTable.BtmSum3Pst(1).ptY = (-4 * UBnd + 0.4) * LtrW
    End Sub
    ''' <summary>
    ''' Same layout as TableMake, built from stTrape1 into stTable1. It also starts at Y 0, with no
    ''' offset for the profile rows.
    ''' </summary>
    Sub TableMake1()
        Dim i As Integer, UBnd As Integer
        Dim LtrW As Double = siTxtTypeH / 3 '1.0mmの高さ　評価子
        Dim LtrH As Double = siTxtTypeW / 3
        UBnd = UBound(stTrape1)
        UBnd = 2 + UBnd + 3
        ReDim stTable1.Rows(UBnd)
        ReDim stTable1.Columns(3) '列数　4
        ReDim stTable1.TopMdsPst(2)  '上段見出し（3箇所）6行目
        ReDim stTable1.CntnsPst(UBound(stTrape1), 4) '1列
        ReDim stTable1.BtmSum1Pst(2) '合計１
        ReDim stTable1.BtmSum2Pst(2) '合計2
        ReDim stTable1.BtmSum3Pst(1) '引抜長
        For i = 0 To UBnd
            stTable1.Rows(i).StPoint.ptX = 0 * LtrH
            stTable1.Rows(i).StPoint.ptY = (-4 * i) * LtrW
            stTable1.Rows(i).EnPoint.ptX = 118 * LtrH
            stTable1.Rows(i).EnPoint.ptY = (-4 * i) * LtrW
        Next
        stTable1.Columns(0).StPoint.ptX = 0 : stTable1.Columns(0).StPoint.ptY = 0
        stTable1.Columns(0).EnPoint.ptX = 0 : stTable1.Columns(0).EnPoint.ptY = (-4 * UBnd) * LtrW
        stTable1.Columns(1).StPoint.ptX = 14 * LtrH : stTable1.Columns(1).StPoint.ptY = 0
        stTable1.Columns(1).EnPoint.ptX = 14 * LtrH : stTable1.Columns(1).EnPoint.ptY = (-4 * UBnd + 8) * LtrW
        stTable1.Columns(2).StPoint.ptX = 30 * LtrH : stTable1.Columns(2).StPoint.ptY = 0
        stTable1.Columns(2).EnPoint.ptX = 30 * LtrH : stTable1.Columns(2).EnPoint.ptY = (-4 * UBnd) * LtrW
        stTable1.Columns(3).StPoint.ptX = 118 * LtrH : stTable1.Columns(3).StPoint.ptY = 0
        stTable1.Columns(3).EnPoint.ptX = 118 * LtrH : stTable1.Columns(3).EnPoint.ptY = (-4 * UBnd) * LtrW

        '上段見出し設定
        stTable1.TopMdsPst(0).ptX = 4 * LtrH : stTable1.TopMdsPst(0).ptY = -3.6 * LtrW
        stTable1.TopMdsPst(1).ptX = 16.5 * LtrH : stTable1.TopMdsPst(1).ptY = -3.6 * LtrW
        stTable1.TopMdsPst(2).ptX = 67 * LtrH : stTable1.TopMdsPst(2).ptY = -3.6 * LtrW

        '内容設定
        For i = 0 To UBound(stTrape1)
            stTable1.CntnsPst(i, 0).ptX = 3 * LtrH : stTable1.CntnsPst(i, 0).ptY = (-4 - 4 * i - 3.6) * LtrW
            stTable1.CntnsPst(i, 1).ptX = 16 * LtrH : stTable1.CntnsPst(i, 1).ptY = (-4 - 4 * i - 3.6) * LtrW
            stTable1.CntnsPst(i, 2).ptX = 30.5 * LtrH : stTable1.CntnsPst(i, 2).ptY = (-4 - 4 * i - 3.6) * LtrW
            stTable1.CntnsPst(i, 3).ptX = 80 * LtrH : stTable1.CntnsPst(i, 3).ptY = (-4 - 4 * i - 3.6) * LtrW
            stTable1.CntnsPst(i, 4).ptX = 98 * LtrH : stTable1.CntnsPst(i, 4).ptY = (-4 - 4 * i - 3.6) * LtrW
        Next

        '下段設定
        stTable1.BtmSum1Pst(0).ptX = 4 * LtrH : stTable1.BtmSum1Pst(0).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW
        stTable1.BtmSum1Pst(1).ptX = 16 * LtrH : stTable1.BtmSum1Pst(1).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW
        stTable1.BtmSum1Pst(2).ptX = 98 * LtrH : stTable1.BtmSum1Pst(2).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW
        stTable1.BtmSum2Pst(0).ptX = 6 * LtrH : stTable1.BtmSum2Pst(0).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW
        stTable1.BtmSum2Pst(1).ptX = 34 * LtrH : stTable1.BtmSum2Pst(1).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW
        stTable1.BtmSum2Pst(2).ptX = 98 * LtrH : stTable1.BtmSum2Pst(2).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW
        stTable1.BtmSum3Pst(0).ptX = 6 * LtrH : stTable1.BtmSum3Pst(0).ptY = (-4 * UBnd + 0.4) * LtrW
        stTable1.BtmSum3Pst(1).ptX = 59 * LtrH : stTable1.BtmSum3Pst(1).ptY = (-4 * UBnd + 0.4) * LtrW
    End Sub
    ''' <summary>
    ''' Same grid as TableMake for stTrape2, moved down by TblSiImg so this table lines up with the
    ''' stTrape2 profile rows. Because the block below reads the last element of stTrape1, stTrape1
    ''' must be filled, and LstPtch1 should be the value ToueiMake1 returns.
    ''' </summary>
    Sub TableMake2(ByVal LstPtch1 As Double)
        Dim i As Integer, UBnd As Integer
        Dim LtrW As Double = siTxtTypeH / 3 '1.0mmの高さ　評価子
        Dim LtrH As Double = siTxtTypeW / 3
        UBnd = UBound(stTrape2)
        UBnd = 2 + UBnd + 3
        Dim TblSiImg As Double
        Dim Hght As Double = 0, MaxHght As Double
        ' i and MaxHght are untouched locals, so both are 0 and this block always runs. It takes
        ' the same extents as the start of ToueiMake2.
        If i = 0 Then
            If Hght > stTrape1(UBound(stTrape1)).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                Hght = stTrape1(UBound(stTrape1)).StHgt
            End If
            If Hght > stTrape1(UBound(stTrape1)).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                Hght = stTrape1(UBound(stTrape1)).EnHgt
            End If
            If MaxHght < stTrape2(i).StHgt Then '始点側の地盤高で数値の一番大きい物を選択
                MaxHght = stTrape2(i).StHgt
            End If
            If MaxHght < stTrape2(i).EnHgt Then '終点側の地盤高で数値の一番大きい物を選択
                MaxHght = stTrape2(i).EnHgt
            End If
        End If
        Hght = Math.Abs(Hght)
        MaxHght = Math.Abs(MaxHght)
        ' (siTxtTypeH * 6) / iScale equals StPtGL, so the inner sum repeats ToueiMake2's starting
        ' pitch in model units. Multiplying by iScale moves it into the table's unscaled text
        ' units, and six text heights are added. Example: siTxtTypeH 3, iScale 100, LstPtch1 2 and
        ' zero extents give 18 + (2 + 0.18 + 0.18) * 100 = 254.
        TblSiImg = (siTxtTypeH * 6) + ((LstPtch1 + (Hght * HghtScale) + ((siTxtTypeH * 6) / iScale) + (MaxHght * HghtScale) + ((siTxtTypeH * 6) / iScale)) * iScale)
        ReDim stTable2.Rows(UBnd)
        ReDim stTable2.Columns(3) '列数　4
        ReDim stTable2.TopMdsPst(2)  '上段見出し（3箇所）6行目
        ReDim stTable2.CntnsPst(UBound(stTrape2), 4) '1列
        ReDim stTable2.BtmSum1Pst(2) '合計１
        ReDim stTable2.BtmSum2Pst(2) '合計2
        ReDim stTable2.BtmSum3Pst(1) '引抜長
        For i = 0 To UBnd
            stTable2.Rows(i).StPoint.ptX = 0 * LtrH
            ' Each table Y value is its TableMake value minus TblSiImg, so the whole grid keeps
            ' its shape and moves down as one block.
            stTable2.Rows(i).StPoint.ptY = (-4 * i) * LtrW - TblSiImg
            stTable2.Rows(i).EnPoint.ptX = 118 * LtrH
            stTable2.Rows(i).EnPoint.ptY = (-4 * i) * LtrW - TblSiImg
        Next
        stTable2.Columns(0).StPoint.ptX = 0 : stTable2.Columns(0).StPoint.ptY = 0 - TblSiImg
        stTable2.Columns(0).EnPoint.ptX = 0 : stTable2.Columns(0).EnPoint.ptY = (-4 * UBnd) * LtrW - TblSiImg
        stTable2.Columns(1).StPoint.ptX = 14 * LtrH : stTable2.Columns(1).StPoint.ptY = 0 - TblSiImg
        stTable2.Columns(1).EnPoint.ptX = 14 * LtrH : stTable2.Columns(1).EnPoint.ptY = (-4 * UBnd + 8) * LtrW - TblSiImg
        stTable2.Columns(2).StPoint.ptX = 30 * LtrH : stTable2.Columns(2).StPoint.ptY = 0 - TblSiImg
        stTable2.Columns(2).EnPoint.ptX = 30 * LtrH : stTable2.Columns(2).EnPoint.ptY = (-4 * UBnd) * LtrW - TblSiImg
        stTable2.Columns(3).StPoint.ptX = 118 * LtrH : stTable2.Columns(3).StPoint.ptY = 0 - TblSiImg
        stTable2.Columns(3).EnPoint.ptX = 118 * LtrH : stTable2.Columns(3).EnPoint.ptY = (-4 * UBnd) * LtrW - TblSiImg

        '上段見出し設定
        stTable2.TopMdsPst(0).ptX = 4 * LtrH : stTable2.TopMdsPst(0).ptY = -3.6 * LtrW - TblSiImg
        stTable2.TopMdsPst(1).ptX = 16.5 * LtrH : stTable2.TopMdsPst(1).ptY = -3.6 * LtrW - TblSiImg
        stTable2.TopMdsPst(2).ptX = 67 * LtrH : stTable2.TopMdsPst(2).ptY = -3.6 * LtrW - TblSiImg

        '内容設定
        For i = 0 To UBound(stTrape2)
            stTable2.CntnsPst(i, 0).ptX = 3 * LtrH : stTable2.CntnsPst(i, 0).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
            stTable2.CntnsPst(i, 1).ptX = 16 * LtrH : stTable2.CntnsPst(i, 1).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
            stTable2.CntnsPst(i, 2).ptX = 30.5 * LtrH : stTable2.CntnsPst(i, 2).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
            stTable2.CntnsPst(i, 3).ptX = 80 * LtrH : stTable2.CntnsPst(i, 3).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
            stTable2.CntnsPst(i, 4).ptX = 98 * LtrH : stTable2.CntnsPst(i, 4).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
        Next

        '下段設定
        stTable2.BtmSum1Pst(0).ptX = 4 * LtrH : stTable2.BtmSum1Pst(0).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW - TblSiImg
        stTable2.BtmSum1Pst(1).ptX = 16 * LtrH : stTable2.BtmSum1Pst(1).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW - TblSiImg
        stTable2.BtmSum1Pst(2).ptX = 98 * LtrH : stTable2.BtmSum1Pst(2).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW - TblSiImg
        stTable2.BtmSum2Pst(0).ptX = 6 * LtrH : stTable2.BtmSum2Pst(0).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW - TblSiImg
        stTable2.BtmSum2Pst(1).ptX = 34 * LtrH : stTable2.BtmSum2Pst(1).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW - TblSiImg
        stTable2.BtmSum2Pst(2).ptX = 98 * LtrH : stTable2.BtmSum2Pst(2).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW - TblSiImg
        stTable2.BtmSum3Pst(0).ptX = 6 * LtrH : stTable2.BtmSum3Pst(0).ptY = (-4 * UBnd + 0.4) * LtrW - TblSiImg
        stTable2.BtmSum3Pst(1).ptX = 59 * LtrH : stTable2.BtmSum3Pst(1).ptY = (-4 * UBnd + 0.4) * LtrW - TblSiImg
    End Sub
    ''' <summary>
    ''' Same grid as TableMake2 for stTrape3, moved down by an offset built from LstPtch2, the last
    ''' stTrape2 segment and the first stTrape3 segment. It matches the start pitch ToueiMake3 uses.
    ''' stTrape2 must be filled before this runs.
    ''' </summary>
    Sub TableMake3(ByVal LstPtch2 As Double)
        Dim i As Integer, UBnd As Integer
        Dim LtrW As Double = siTxtTypeH / 3 '1.0mmの高さ　評価子
        Dim LtrH As Double = siTxtTypeW / 3
        UBnd = UBound(stTrape3)
        UBnd = 2 + UBnd + 3
        Dim TblSiImg As Double
        Dim Hght As Double = 0, MaxHght As Double
        If i = 0 Then
            If Hght > stTrape2(UBound(stTrape2)).StHgt Then '始点側の地盤高で数値の一番小さい物を選択
                Hght = stTrape2(UBound(stTrape2)).StHgt
            End If
            If Hght > stTrape2(UBound(stTrape2)).EnHgt Then '終点側の地盤高で数値の一番小さい物を選択
                Hght = stTrape2(UBound(stTrape2)).EnHgt
            End If
            If MaxHght < stTrape3(i).StHgt Then '始点側の地盤高で数値の一番大きい物を選択
                MaxHght = stTrape3(i).StHgt
            End If
            If MaxHght < stTrape3(i).EnHgt Then '終点側の地盤高で数値の一番大きい物を選択
                MaxHght = stTrape3(i).EnHgt
            End If
        End If
        Hght = Math.Abs(Hght)
        MaxHght = Math.Abs(MaxHght)
        ' Same conversion as TableMake2: the model-unit start pitch times iScale, plus six text
        ' heights, gives the distance the table is moved below Y 0.
        TblSiImg = (siTxtTypeH * 6) + ((LstPtch2 + (Hght * HghtScale) + ((siTxtTypeH * 6) / iScale) + (MaxHght * HghtScale) + ((siTxtTypeH * 6) / iScale)) * iScale)
        ReDim stTable3.Rows(UBnd)
        ReDim stTable3.Columns(3) '列数　4
        ReDim stTable3.TopMdsPst(2)  '上段見出し（3箇所）6行目
        ReDim stTable3.CntnsPst(UBound(stTrape3), 4) '1列
        ReDim stTable3.BtmSum1Pst(2) '合計１
        ReDim stTable3.BtmSum2Pst(2) '合計2
        ReDim stTable3.BtmSum3Pst(1) '引抜長
        For i = 0 To UBnd
            stTable3.Rows(i).StPoint.ptX = 0 * LtrH
            stTable3.Rows(i).StPoint.ptY = (-4 * i) * LtrW - TblSiImg
            stTable3.Rows(i).EnPoint.ptX = 118 * LtrH
            stTable3.Rows(i).EnPoint.ptY = (-4 * i) * LtrW - TblSiImg
        Next
        stTable3.Columns(0).StPoint.ptX = 0 : stTable3.Columns(0).StPoint.ptY = 0 - TblSiImg
        stTable3.Columns(0).EnPoint.ptX = 0 : stTable3.Columns(0).EnPoint.ptY = (-4 * UBnd) * LtrW - TblSiImg
        stTable3.Columns(1).StPoint.ptX = 14 * LtrH : stTable3.Columns(1).StPoint.ptY = 0 - TblSiImg
        stTable3.Columns(1).EnPoint.ptX = 14 * LtrH : stTable3.Columns(1).EnPoint.ptY = (-4 * UBnd + 8) * LtrW - TblSiImg
        stTable3.Columns(2).StPoint.ptX = 30 * LtrH : stTable3.Columns(2).StPoint.ptY = 0 - TblSiImg
        stTable3.Columns(2).EnPoint.ptX = 30 * LtrH : stTable3.Columns(2).EnPoint.ptY = (-4 * UBnd) * LtrW - TblSiImg
        stTable3.Columns(3).StPoint.ptX = 118 * LtrH : stTable3.Columns(3).StPoint.ptY = 0 - TblSiImg
        stTable3.Columns(3).EnPoint.ptX = 118 * LtrH : stTable3.Columns(3).EnPoint.ptY = (-4 * UBnd) * LtrW - TblSiImg

        '上段見出し設定
        stTable3.TopMdsPst(0).ptX = 4 * LtrH : stTable3.TopMdsPst(0).ptY = -3.6 * LtrW - TblSiImg
        stTable3.TopMdsPst(1).ptX = 16.5 * LtrH : stTable3.TopMdsPst(1).ptY = -3.6 * LtrW - TblSiImg
        stTable3.TopMdsPst(2).ptX = 67 * LtrH : stTable3.TopMdsPst(2).ptY = -3.6 * LtrW - TblSiImg

        '内容設定
        For i = 0 To UBound(stTrape3)
            stTable3.CntnsPst(i, 0).ptX = 3 * LtrH : stTable3.CntnsPst(i, 0).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
            stTable3.CntnsPst(i, 1).ptX = 16 * LtrH : stTable3.CntnsPst(i, 1).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
            stTable3.CntnsPst(i, 2).ptX = 30.5 * LtrH : stTable3.CntnsPst(i, 2).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
            stTable3.CntnsPst(i, 3).ptX = 80 * LtrH : stTable3.CntnsPst(i, 3).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
            stTable3.CntnsPst(i, 4).ptX = 98 * LtrH : stTable3.CntnsPst(i, 4).ptY = (-4 - 4 * i - 3.6) * LtrW - TblSiImg
        Next

        '下段設定
        stTable3.BtmSum1Pst(0).ptX = 4 * LtrH : stTable3.BtmSum1Pst(0).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW - TblSiImg
        stTable3.BtmSum1Pst(1).ptX = 16 * LtrH : stTable3.BtmSum1Pst(1).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW - TblSiImg
        stTable3.BtmSum1Pst(2).ptX = 98 * LtrH : stTable3.BtmSum1Pst(2).ptY = (-4 * (UBnd - 2) + 0.4) * LtrW - TblSiImg
        stTable3.BtmSum2Pst(0).ptX = 6 * LtrH : stTable3.BtmSum2Pst(0).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW - TblSiImg
        stTable3.BtmSum2Pst(1).ptX = 34 * LtrH : stTable3.BtmSum2Pst(1).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW - TblSiImg
        stTable3.BtmSum2Pst(2).ptX = 98 * LtrH : stTable3.BtmSum2Pst(2).ptY = (-4 * (UBnd - 1) + 0.4) * LtrW - TblSiImg
        stTable3.BtmSum3Pst(0).ptX = 6 * LtrH : stTable3.BtmSum3Pst(0).ptY = (-4 * UBnd + 0.4) * LtrW - TblSiImg
        stTable3.BtmSum3Pst(1).ptX = 59 * LtrH : stTable3.BtmSum3Pst(1).ptY = (-4 * UBnd + 0.4) * LtrW - TblSiImg
    End Sub

End Module
