' Rebuilds the command list in Hairetsu.sArrayJ for the data sets suffixed 3, which the output
' labels "③", and writes the list to the file at Hairetsu.sFilePathJ. It keeps the existing
' leading entries up to the first "#" line and updates the "cn" line. It then appends layer and
' line-type settings, plan boxes with leaders and labels, section views with heights and
' dimensions, a calculation table, a grey fill, and a closing "#". Every append writes into the
' free last slot and then grows the array by one. Many parallel Hairetsu arrays are read by the
' same index, so they must be filled and sized together before the call.
Option Strict Off
Option Explicit On
Partial Public Class TextWork
    ''' <summary>
    ''' sArrayJ must hold at least two entries on entry. stTouei3 needs at least one entry. stLine3,
    ''' stPolyline3, TblFlag3 and stTrape3 must be at least as long as stMidashi3, since all are
    ''' indexed by the same i; stMidashi3 must be at least as long as stTouei3.
    ''' </summary>
    Public Sub TextOut3()
        Dim Str As String
        Dim Sx As Double
        Dim Sy As Double
        Dim Ex As Double
        Dim Ey As Double
        Dim d_x As Double
        Dim d_y As Double
        Dim aveX As Double
        Dim aveY As Double

        Dim stPt As Integer
        Dim sNewLayer As String
        Dim LayerCnt As Integer
        Dim i As Integer
        Dim j As Integer
        Dim dWkX As Double
        Dim dWkY As Double
        Dim kari As Integer
        Dim dCircleR As Single
        Dim charNumW As Integer

        Dim ptXX As Double
        Dim ptYY As Double
        Dim uvX As Double
        Dim uvY As Double

        Dim dWk4 As Double
        Dim dWk3 As Double
        Dim WordStr As String
        Dim SetSpace As Single
        Dim Lvl1Len As Double
        Dim ColorNum As Integer
        Dim Col3 As String
        Dim ColR As Integer
        Dim ColG As Integer
        Dim ColB As Integer



        ' SetSpace is never changed below, so it adds nothing to the stroke positions near the
        ' end.
        SetSpace = 0.0
        LayerCnt = UBound(Hairetsu.sArrayJ)

        ' The layer group is read as a hex digit: a to f in either case give 10 to 15. Anything
        ' else goes through Val, so "3" gives 3 and a non-numeric string gives 0.
        If Hairetsu.sCngLayerG = "a" Or Hairetsu.sCngLayerG = "A" Then
            stPt = 10
        ElseIf Hairetsu.sCngLayerG = "b" Or Hairetsu.sCngLayerG = "B" Then
            stPt = 11
        ElseIf Hairetsu.sCngLayerG = "c" Or Hairetsu.sCngLayerG = "C" Then
            stPt = 12
        ElseIf Hairetsu.sCngLayerG = "d" Or Hairetsu.sCngLayerG = "D" Then
            stPt = 13
        ElseIf Hairetsu.sCngLayerG = "e" Or Hairetsu.sCngLayerG = "E" Then
            stPt = 14
        ElseIf Hairetsu.sCngLayerG = "f" Or Hairetsu.sCngLayerG = "F" Then
            stPt = 15
        Else
            stPt = Val(Hairetsu.sCngLayerG)
        End If

        ' iCngScale is the reciprocal of the chosen group's iLyrNm entry. When it differs from
        ' iScale the user is warned, but drawing still goes on using iScale.
        iCngScale = 1 / iLyrNm(stPt)

        If iCngScale <> Hairetsu.iScale Then
            MessageBox.Show("レイヤグループの縮尺が異なるため" _
                & "正しく描画できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Drops entry 0 by moving every later entry down one place and then cutting the last slot,
        ' so n entries become n-1.
        For j = 0 To LayerCnt - 1
            Hairetsu.sArrayJ(j) = Hairetsu.sArrayJ(j + 1)
        Next j
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt - 1)

        LayerCnt = UBound(Hairetsu.sArrayJ)

        'レイヤグループを一旦消して再度記入する
        kari = 0
        ' Finds the last entry starting with "cn" and rewrites it with iCngTxtType. When none
        ' matches, kari stays 0 and the first entry is the one replaced.
        For j = 0 To LayerCnt
            sNewLayer = Hairetsu.sArrayJ(j)
            If Microsoft.VisualBasic.Left(sNewLayer, 2) = "cn" Then
                kari = j
            End If
        Next j


        Hairetsu.sArrayJ(kari) = "cn" & Hairetsu.iCngTxtType

        LayerCnt = UBound(Hairetsu.sArrayJ)
        kari = 0
        ' Finds the first entry starting with "#". ReDim Preserve then keeps entries 0 through
        ' that index and discards everything after it, and the "#" slot itself is overwritten by
        ' the "lg" line. With no "#" entry, only entry 0 survives and it is overwritten.
        For j = 0 To LayerCnt
            sNewLayer = Hairetsu.sArrayJ(j)
            If Microsoft.VisualBasic.Left(sNewLayer, 1) = "#" Then
                kari = j
                Exit For
            End If
        Next j

        ReDim Preserve Hairetsu.sArrayJ(kari)
        LayerCnt = UBound(Hairetsu.sArrayJ)


        ' From here every append follows one pattern: write at UBound, then grow by one, so a free
        ' slot always sits last. These four lines carry sCngLayerG, sCngLayerY, iCngLnType and
        ' line type 1.
        Hairetsu.sArrayJ(LayerCnt) = "lg" & Hairetsu.sCngLayerG
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        LayerCnt = UBound(Hairetsu.sArrayJ)

        Hairetsu.sArrayJ(LayerCnt) = "ly" & Hairetsu.sCngLayerY
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        LayerCnt = UBound(Hairetsu.sArrayJ)

        Hairetsu.sArrayJ(LayerCnt) = "lc" & Hairetsu.iCngLnType
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        LayerCnt = UBound(Hairetsu.sArrayJ)

        Hairetsu.sArrayJ(LayerCnt) = "lt" & 1
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)


        ' The loop visits every index but acts only at i = 0, so only the first stLine3 segment is
        ' written here. A plain line entry is start x, start y, end x, end y.
        For i = 0 To UBound(Hairetsu.stLine3)
            If i = 0 Then
                Sx = Hairetsu.stLine3(i).StPoint.ptX
                Sy = Hairetsu.stLine3(i).StPoint.ptY
                Ex = Hairetsu.stLine3(i).EnPoint.ptX
                Ey = Hairetsu.stLine3(i).EnPoint.ptY

                LayerCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(LayerCnt) = Sx & " " & Sy & " " & Ex & " " & Ey
                ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
            End If
        Next i

        ' Each heading item is placed at stPolyline3(i) plus an offset divided by iScale. The
        ' offsets in stMBox, stMBox2, BoxPst and Hikid are therefore scaled into drawing units.
        ' Example: point (1000, 2000), BoxPst (5, 0), box start (0, 10) and iScale 0.01 give
        ' (1500, 3000).
        For i = 0 To UBound(Hairetsu.stMidashi3)

            ' TblFlag3 = 0 selects stMBox with two dividers and a second-level string. Any other
            ' value selects stMBox2 with one divider and no second-level string.
            If Hairetsu.TblFlag3(i) = 0 Then
                For j = 0 To 3

                    d_x = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox.Box(j).StPoint.ptX) / Hairetsu.iScale
                    d_y = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox.Box(j).StPoint.ptY) / Hairetsu.iScale
                    Ex = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox.Box(j).EnPoint.ptX) / Hairetsu.iScale
                    Ey = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox.Box(j).EnPoint.ptY) / Hairetsu.iScale

                    LayerCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(LayerCnt) = d_x & " " & d_y & " " & Ex & " " & Ey
                    ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

                    ' Items 0 and 1 get a "③" mark at the first box edge's start x and end y,
                    ' raised by a quarter text height. Text entries are "ch x y dx dy" then a
                    ' double quote and the string; "1 0" runs the text along +x.
                    If i = 0 And j = 0 Then
                        WordStr = "③"
                        LayerCnt = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & Ey + Hairetsu.siTxtTypeH / Hairetsu.iScale * 1 / 4 & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
                        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
                    End If
                    If i = 1 And j = 0 Then
                        WordStr = "③"
                        LayerCnt = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & Ey + Hairetsu.siTxtTypeH / Hairetsu.iScale * 1 / 4 & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
                        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
                    End If
                Next j

                ' The two stMBox dividers are offset exactly like the box edges.
                For j = 0 To 1

                    d_x = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox.Sikir(j).StPoint.ptX) / Hairetsu.iScale
                    d_y = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox.Sikir(j).StPoint.ptY) / Hairetsu.iScale
                    Ex = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox.Sikir(j).EnPoint.ptX) / Hairetsu.iScale
                    Ey = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox.Sikir(j).EnPoint.ptY) / Hairetsu.iScale

                    LayerCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(LayerCnt) = d_x & " " & d_y & " " & Ex & " " & Ey
                    ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
                Next j
            Else

                For j = 0 To 3

                    d_x = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox2.Box(j).StPoint.ptX) / Hairetsu.iScale
                    d_y = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox2.Box(j).StPoint.ptY) / Hairetsu.iScale
                    Ex = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox2.Box(j).EnPoint.ptX) / Hairetsu.iScale
                    Ey = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox2.Box(j).EnPoint.ptY) / Hairetsu.iScale

                    LayerCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(LayerCnt) = d_x & " " & d_y & " " & Ex & " " & Ey
                    ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

                    If i = 0 And j = 0 Then
                        WordStr = "③"
                        LayerCnt = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & Ey + Hairetsu.siTxtTypeH / Hairetsu.iScale * 1 / 4 & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
                        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
                    End If
                    If i = 1 And j = 0 Then
                        WordStr = "③"
                        WordStr = "③"
                        LayerCnt = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & Ey + Hairetsu.siTxtTypeH / Hairetsu.iScale * 1 / 4 & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
                        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
                    End If
                Next j

                ' Only the first divider of stMBox2 is drawn.
                For j = 0 To 0

                    d_x = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox2.Sikir(j).StPoint.ptX) / Hairetsu.iScale
                    d_y = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox2.Sikir(j).StPoint.ptY) / Hairetsu.iScale
                    Ex = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox2.Sikir(j).EnPoint.ptX) / Hairetsu.iScale
                    Ey = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox2.Sikir(j).EnPoint.ptY) / Hairetsu.iScale

                    LayerCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(LayerCnt) = d_x & " " & d_y & " " & Ex & " " & Ey
                    ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
                Next j
            End If


            ' The two leader segments skip BoxPst. A circle of one fifth text height, written as
            ' "ci x y r 0 360", marks the start of leader 0.
            For j = 0 To 1

                d_x = Hairetsu.stPolyline3(i).ptX + Hairetsu.stMidashi3(i).Hikid(j).StPoint.ptX / Hairetsu.iScale
                d_y = Hairetsu.stPolyline3(i).ptY + Hairetsu.stMidashi3(i).Hikid(j).StPoint.ptY / Hairetsu.iScale
                Ex = Hairetsu.stPolyline3(i).ptX + Hairetsu.stMidashi3(i).Hikid(j).EnPoint.ptX / Hairetsu.iScale
                Ey = Hairetsu.stPolyline3(i).ptY + Hairetsu.stMidashi3(i).Hikid(j).EnPoint.ptY / Hairetsu.iScale

                LayerCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(LayerCnt) = d_x & " " & d_y & " " & Ex & " " & Ey
                ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

                If j = 0 Then
                    dCircleR = Hairetsu.siTxtTypeH / 5 / Hairetsu.iScale
                    LayerCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(LayerCnt) = "ci " & d_x & " " & d_y & " " & dCircleR & " " & 0 & " " & 360
                    ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
                End If
            Next j


            If Hairetsu.TblFlag3(i) = 0 Then
                Str = Hairetsu.stMidashi3(i).NumStr
                d_x = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox.NumPst.ptX) / Hairetsu.iScale
                d_y = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox.NumPst.ptY) / Hairetsu.iScale
                LayerCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & d_y & " " & 1 & " " & 0 & " " & Chr(34) & Str
                ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
            Else
                Str = Hairetsu.stMidashi3(i).NumStr
                d_x = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox2.NumPst.ptX) / Hairetsu.iScale
                d_y = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox2.NumPst.ptY) / Hairetsu.iScale
                LayerCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & d_y & " " & 1 & " " & 0 & " " & Chr(34) & Str
                ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
            End If

            ' Lvl1Str always uses stMBox.Lvl1Pst, even when the box came from stMBox2.
            Str = Hairetsu.stMidashi3(i).Lvl1Str
            d_x = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox.Lvl1Pst.ptX) / Hairetsu.iScale
            d_y = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox.Lvl1Pst.ptY) / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & d_y & " " & 1 & " " & 0 & " " & Chr(34) & Str
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            If Hairetsu.TblFlag3(i) = 0 Then
                Str = Hairetsu.stMidashi3(i).Lvl2Str
                d_x = Hairetsu.stPolyline3(i).ptX + (Hairetsu.stMidashi3(i).BoxPst.ptX + Hairetsu.stMBox.Lvl2Pst.ptX) / Hairetsu.iScale
                d_y = Hairetsu.stPolyline3(i).ptY + (Hairetsu.stMidashi3(i).BoxPst.ptY + Hairetsu.stMBox.Lvl2Pst.ptY) / Hairetsu.iScale
                LayerCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & d_y & " " & 1 & " " & 0 & " " & Chr(34) & Str
                ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
            End If

            ' "#,###" rounds and groups, so 12345.6 shows as "12,346". The label is placed along
            ' stLine3(i), not along the first segment written earlier.
            Str = Format(Hairetsu.stTrape3(i).Lngth, "#,###")
            Sx = Hairetsu.stLine3(i).StPoint.ptX
            Sy = Hairetsu.stLine3(i).StPoint.ptY
            Ex = Hairetsu.stLine3(i).EnPoint.ptX
            Ey = Hairetsu.stLine3(i).EnPoint.ptY

            d_x = Ex - Sx
            d_y = Ey - Sy

            ptXX = (Sx + Ex) / 2
            ptYY = (Sy + Ey) / 2

            uvX = Hairetsu.MyCal.AxisToUnitC(Sx, Sy, Ex, Ey).amtX
            uvY = Hairetsu.MyCal.AxisToUnitC(Sx, Sy, Ex, Ey).amtY

            ' The direction is reversed so the text does not read upside down. Down or down-left
            ' always flips; down-right flips only when steeper than 45 degrees; up-left flips only
            ' when shallower; at exactly 45 degrees neither flips. Example: (0,0) to (-10,2) has
            ' ratio 0.2, so it becomes (10,-2). The start then moves a quarter of the text length
            ' along uv, with the opposite sign to the one the direction got. With "12,346", width
            ' 3 and iScale 0.01, that quarter length is 450.
            If d_x <= 0 And d_y < 0 Then
                d_x = d_x * -1
                d_y = d_y * -1
                ptXX = ptXX + uvX * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                ptYY = ptYY + uvY * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
            ElseIf d_x > 0 And d_y < 0 Then
                If Math.Abs(d_y / d_x) > 1 Then
                    d_x = d_x * -1
                    d_y = d_y * -1
                    ptXX = ptXX + uvX * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                    ptYY = ptYY + uvY * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                Else
                    ptXX = ptXX + uvX * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * -1
                    ptYY = ptYY + uvY * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * -1
                End If
            ElseIf d_x < 0 And d_y >= 0 Then
                If Math.Abs(d_y / d_x) < 1 Then
                    d_x = d_x * -1
                    d_y = d_y * -1
                    ptXX = ptXX + uvX * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                    ptYY = ptYY + uvY * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                Else
                    ptXX = ptXX + uvX * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * -1
                    ptYY = ptYY + uvY * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * -1
                End If
            Else
                ptXX = ptXX + uvX * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * -1
                ptYY = ptYY + uvY * (Len(Str) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * -1
            End If

            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & ptXX & " " & ptYY & " " & d_x & " " & d_y & " " & Chr(34) & Str
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i
        aveX = 0
        aveY = 0
        j = 0
        For i = 0 To UBound(Hairetsu.stMidashi3)
            Sx = Hairetsu.stPolyline3(i).ptX
            Sy = Hairetsu.stPolyline3(i).ptY
            aveX = aveX + Sx
            aveY = aveY + Sy
            ' A point at (0, 0) adds nothing to the sums and is not counted in j. With j = 0 the
            ' Double division gives Infinity or NaN rather than an exception.
            If Sx <> 0 Or Sy <> 0 Then j = j + 1
        Next i

        ' The averaged "③" mark is written only when stMidashi3 has at least two entries.
        If (UBound(Hairetsu.stMidashi3)) > 0 Then
            ptXX = aveX / j
            ptYY = aveY / j
            WordStr = "③"
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & ptXX & " " & ptYY & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        End If


        ' In each section view, line type 5 is used for the design ground line and line type 1 for
        ' the rest. stTouei3 coordinates are used unscaled, while text offsets are divided by
        ' iScale.
        For i = 0 To UBound(Hairetsu.stTouei3)
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "lt" & 5
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            ' The ground line label sits at the line's start, moved right by a quarter text width.
            Sx = Hairetsu.stTouei3(i).GL_Line.StPoint.ptX
            Sy = Hairetsu.stTouei3(i).GL_Line.StPoint.ptY
            Ex = Hairetsu.stTouei3(i).GL_Line.EnPoint.ptX
            Ey = Hairetsu.stTouei3(i).GL_Line.EnPoint.ptY
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Sx & " " & Sy & " " & Ex & " " & Ey
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            WordStr = "▽設計GL"
            dWkX = Hairetsu.siTxtTypeW * 0.25 / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)

            Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx + dWkX & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            ' Only the first view gets a "③" mark, at the ground line start x. Its y is 1000 above
            ' the ground line start when both Square(0) and Square(1) end less than 1000 above it;
            ' otherwise it is the higher of the two end y values. Example: ground line at 0 with
            ' ends 600 and 1500 gives 1500; ends 600 and 900 give 1000.
            If i = 0 Then
                If Hairetsu.stTouei3(0).Square(0).EnPoint.ptY - Hairetsu.stTouei3(0).GL_Line.StPoint.ptY < 1000 And Hairetsu.stTouei3(0).Square(1).EnPoint.ptY - Hairetsu.stTouei3(0).GL_Line.StPoint.ptY < 1000 Then
                    Sy = Hairetsu.stTouei3(0).GL_Line.StPoint.ptY + 1000
                ElseIf Hairetsu.stTouei3(0).Square(0).EnPoint.ptY < Hairetsu.stTouei3(0).Square(1).EnPoint.ptY Then
                    Sy = Hairetsu.stTouei3(0).Square(1).EnPoint.ptY
                Else
                    Sy = Hairetsu.stTouei3(0).Square(0).EnPoint.ptY
                End If

                WordStr = "③"
                LayerCnt = UBound(Hairetsu.sArrayJ)

                Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx + dWkX & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
                ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
            End If
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "lt" & 1
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            dCircleR = Hairetsu.siTxtTypeH / 10 / Hairetsu.iScale

            ' Edge 0 carries the start height and edge 1 the end height. Each is divided by 1000,
            ' shown with three decimals, written vertically ("0 1") and pulled down by a quarter
            ' of its text length. Example: StHgt 1250 gives "1.250", five characters, so width 3
            ' and iScale 0.01 move it down 375.
            For j = 0 To 3
                Sx = Hairetsu.stTouei3(i).Square(j).StPoint.ptX
                Sy = Hairetsu.stTouei3(i).Square(j).StPoint.ptY
                Ex = Hairetsu.stTouei3(i).Square(j).EnPoint.ptX
                Ey = Hairetsu.stTouei3(i).Square(j).EnPoint.ptY

                LayerCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(LayerCnt) = Sx & " " & Sy & " " & Ex & " " & Ey
                ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

                If j = 0 Then
                    d_x = (Sx + Ex) / 2
                    d_y = (Sy + Ey) / 2
                    Str = Format(Hairetsu.stTrape3(i).StHgt / 1000, "0.000")
                    dWkY = Hairetsu.siTxtTypeW * Str.Length * 0.5 * 0.5 / Hairetsu.iScale

                    LayerCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x & " " & d_y - dWkY & " " & 0 & " " & 1 & " " & Chr(34) & Str
                    ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

                End If
                If j = 1 Then
                    d_x = (Sx + Ex) / 2
                    d_y = (Sy + Ey) / 2
                    Str = Format(Hairetsu.stTrape3(i).EnHgt / 1000, "0.000")

                    ' The end height is also pushed right by 1.05 text widths.
                    dWkX = Hairetsu.siTxtTypeW * 1.05 / Hairetsu.iScale
                    dWkY = Hairetsu.siTxtTypeW * Str.Length * 0.5 * 0.5 / Hairetsu.iScale

                    LayerCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(LayerCnt) = "ch " & d_x + dWkX & " " & d_y - dWkY & " " & 0 & " " & 1 & " " & Chr(34) & Str
                    ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

                End If

            Next j

            Sx = Hairetsu.stTouei3(i).SunpMain.StPoint.ptX
            Sy = Hairetsu.stTouei3(i).SunpMain.StPoint.ptY
            Ex = Hairetsu.stTouei3(i).SunpMain.EnPoint.ptX
            Ey = Hairetsu.stTouei3(i).SunpMain.EnPoint.ptY

            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Sx & " " & Sy & " " & Ex & " " & Ey
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)


            LayerCnt = UBound(Hairetsu.sArrayJ)
            ' Both dimension ends get circles of one tenth text height, using the dCircleR set above.
            Hairetsu.sArrayJ(LayerCnt) = "ci " & Sx & " " & Sy & " " & dCircleR & " " & 0 & " " & 360
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ci " & Ex & " " & Ey & " " & dCircleR & " " & 0 & " " & 360
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            LayerCnt = UBound(Hairetsu.sArrayJ)
            ' The length label is moved left of the dimension's midpoint by a quarter of its text
            ' length and sits at the start y.
            Str = Format(Hairetsu.stTrape3(i).Lngth, "#,###")
            dWkX = Hairetsu.siTxtTypeW * Str.Length * 0.5 * 0.5 / Hairetsu.iScale

            Hairetsu.sArrayJ(LayerCnt) = "ch " & (Sx + Ex) / 2 - dWkX & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & Str
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            Sx = Hairetsu.stTouei3(i).SunpSubS.StPoint.ptX
            Sy = Hairetsu.stTouei3(i).SunpSubS.StPoint.ptY
            Ex = Hairetsu.stTouei3(i).SunpSubS.EnPoint.ptX
            Ey = Hairetsu.stTouei3(i).SunpSubS.EnPoint.ptY
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Sx & " " & Sy & " " & Ex & " " & Ey
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            ' The start of the sub-dimension is labelled with item i's number, just left of and
            ' below it.
            Str = Hairetsu.stMidashi3(i).NumStr
            dWkX = Hairetsu.siTxtTypeW * 0.5 / Hairetsu.iScale
            dWkY = Hairetsu.siTxtTypeH * 1.25 / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx - dWkX & " " & Sy - dWkY & " " & 1 & " " & 0 & " " & Chr(34) & Str
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            Sx = Hairetsu.stTouei3(i).SunpSubE.StPoint.ptX
            Sy = Hairetsu.stTouei3(i).SunpSubE.StPoint.ptY
            Ex = Hairetsu.stTouei3(i).SunpSubE.EnPoint.ptX
            Ey = Hairetsu.stTouei3(i).SunpSubE.EnPoint.ptY
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Sx & " " & Sy & " " & Ex & " " & Ey
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            ' The end is labelled with the next item's number, and the last view wraps to item 0,
            ' so the labels close into a loop.
            If i = UBound(Hairetsu.stTouei3) Then
                Str = Hairetsu.stMidashi3(0).NumStr
            Else
                Str = Hairetsu.stMidashi3(i + 1).NumStr
            End If
            dWkX = Hairetsu.siTxtTypeW * 0.5 / Hairetsu.iScale
            dWkY = Hairetsu.siTxtTypeH * 1.25 / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx - dWkX & " " & Sy - dWkY & " " & 1 & " " & 0 & " " & Chr(34) & Str
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i


        ' The table is moved right by dMaxLng plus three times the end x of the first ground line.
        ' Table coordinates are divided by iScale before this unscaled shift is added.
        Lvl1Len = Hairetsu.dMaxLng + Hairetsu.stTouei3(0).GL_Line.EnPoint.ptX * 2 * 1.5

        ' A "3" title goes just right of and above the first row's start. Its circle is centred a
        ' quarter text width right and 0.535 text heights up, with radius 0.6 text height, and is
        ' written without arc angles.
        Sx = Hairetsu.stTable3.Rows(0).StPoint.ptX / Hairetsu.iScale + Lvl1Len + Hairetsu.siTxtTypeH / Hairetsu.iScale / 2
        Sy = Hairetsu.stTable3.Rows(0).StPoint.ptY / Hairetsu.iScale + Hairetsu.siTxtTypeW / Hairetsu.iScale / 3
        ptXX = Sx
        ptYY = Sy
        WordStr = "3"
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & ptXX & " " & ptYY & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ci " & (ptXX + (WordStr.ToString.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4)) & " " & (ptYY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 2 * 1.07) & " " & Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.2 / 2
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        ' Grid lines are written as rows first, then columns, each shifted by Lvl1Len.
        For i = 0 To UBound(Hairetsu.stTable3.Rows)
            Sx = Hairetsu.stTable3.Rows(i).StPoint.ptX / Hairetsu.iScale + Lvl1Len
            Sy = Hairetsu.stTable3.Rows(i).StPoint.ptY / Hairetsu.iScale
            Ex = Hairetsu.stTable3.Rows(i).EnPoint.ptX / Hairetsu.iScale + Lvl1Len
            Ey = Hairetsu.stTable3.Rows(i).EnPoint.ptY / Hairetsu.iScale

            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Sx & " " & Sy & " " & Ex & " " & Ey
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i

        For i = 0 To UBound(Hairetsu.stTable3.Columns)
            Sx = Hairetsu.stTable3.Columns(i).StPoint.ptX / Hairetsu.iScale + Lvl1Len
            Sy = Hairetsu.stTable3.Columns(i).StPoint.ptY / Hairetsu.iScale
            Ex = Hairetsu.stTable3.Columns(i).EnPoint.ptX / Hairetsu.iScale + Lvl1Len
            Ey = Hairetsu.stTable3.Columns(i).EnPoint.ptY / Hairetsu.iScale

            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Sx & " " & Sy & " " & Ex & " " & Ey
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i

        ' Header texts for range, perimeter in metres and area in square metres go at TopMdsPst 0
        ' to 2.
        WordStr = "範囲"
        Sx = Hairetsu.stTable3.TopMdsPst(0).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.TopMdsPst(0).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        WordStr = "周長(m)"
        Sx = Hairetsu.stTable3.TopMdsPst(1).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.TopMdsPst(1).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        WordStr = "面積(㎡)"
        Sx = Hairetsu.stTable3.TopMdsPst(2).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.TopMdsPst(2).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)


        ' The five per-row string arrays fill table columns 0 to 4 through CntnsPst(i, column).
        ' Each array runs to its own UBound, so CntnsPst needs at least as many rows as the
        ' longest one.
        For i = 0 To UBound(Hairetsu.sEachRng3)
            WordStr = Hairetsu.sEachRng3(i)
            Sx = Hairetsu.stTable3.CntnsPst(i, 0).ptX / Hairetsu.iScale + Lvl1Len
            Sy = Hairetsu.stTable3.CntnsPst(i, 0).ptY / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i

        For i = 0 To UBound(Hairetsu.sEachLngth3)
            WordStr = Hairetsu.sEachLngth3(i)
            Sx = Hairetsu.stTable3.CntnsPst(i, 1).ptX / Hairetsu.iScale + Lvl1Len
            Sy = Hairetsu.stTable3.CntnsPst(i, 1).ptY / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i

        For i = 0 To UBound(Hairetsu.sEachCal3_1)
            WordStr = Hairetsu.sEachCal3_1(i)
            Sx = Hairetsu.stTable3.CntnsPst(i, 2).ptX / Hairetsu.iScale + Lvl1Len
            Sy = Hairetsu.stTable3.CntnsPst(i, 2).ptY / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i

        For i = 0 To UBound(Hairetsu.sEachCal3_2)
            WordStr = Hairetsu.sEachCal3_2(i)
            Sx = Hairetsu.stTable3.CntnsPst(i, 3).ptX / Hairetsu.iScale + Lvl1Len
            Sy = Hairetsu.stTable3.CntnsPst(i, 3).ptY / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i

        For i = 0 To UBound(Hairetsu.sEachSum3)
            WordStr = Hairetsu.sEachSum3(i)
            Sx = Hairetsu.stTable3.CntnsPst(i, 4).ptX / Hairetsu.iScale + Lvl1Len
            Sy = Hairetsu.stTable3.CntnsPst(i, 4).ptY / Hairetsu.iScale
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        Next i

        ' The bottom rows hold totals (sTotalLng3, sTotalSum3) and then area over perimeter
        ' (sLastCal3, sAverage3). Sx and Sy left by sAverage3 anchor the strokes that follow.
        WordStr = "合計"
        Sx = Hairetsu.stTable3.BtmSum1Pst(0).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.BtmSum1Pst(0).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        WordStr = Hairetsu.sTotalLng3
        Sx = Hairetsu.stTable3.BtmSum1Pst(1).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.BtmSum1Pst(1).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)


        WordStr = Hairetsu.sTotalSum3
        Sx = Hairetsu.stTable3.BtmSum1Pst(2).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.BtmSum1Pst(2).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)


        WordStr = "面積／周長"
        Sx = Hairetsu.stTable3.BtmSum2Pst(0).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.BtmSum2Pst(0).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        WordStr = Hairetsu.sLastCal3
        Sx = Hairetsu.stTable3.BtmSum2Pst(1).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.BtmSum2Pst(1).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        WordStr = Hairetsu.sAverage3
        Sx = Hairetsu.stTable3.BtmSum2Pst(2).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.BtmSum2Pst(2).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        ' dWk4 is 1 when sAverage3 ends in "000". In that case none of the three conditional
        ' stroke blocks below runs.
        If Microsoft.VisualBasic.Right(WordStr, 3) = "000" Then
            dWk4 = 1
        Else
            dWk4 = 0
        End If

        ' Double.Parse throws when sAverage3 is not a number, for example when it is empty. Floor
        ' moves negative values away from zero, so "-123.4" gives "-124".
        dWk3 = Math.Floor(Double.Parse(WordStr))
        Str = dWk3.ToString

        ' charNumW is the length of the floored string. It is raised by one for lengths 4 to 6
        ' when non-negative and for lengths 5 to 7 when negative. Example: "1234.567" gives
        ' "1234", length 4, so charNumW is 5; "-123.4" gives "-124", length 4, which stays 4.
        If Val(WordStr) < 0 Then
            If Str.Length = 0 Then charNumW = 0
            If Str.Length = 5 Then charNumW = 6
            If Str.Length = 6 Then charNumW = 7
            If Str.Length = 7 Then charNumW = 8
            If Str.Length <> 0 And Str.Length <> 7 And Str.Length <> 6 And Str.Length <> 5 Then charNumW = Str.Length
        Else
            If Str.Length = 0 Then charNumW = 0
            If Str.Length = 4 Then charNumW = 5
            If Str.Length = 5 Then charNumW = 6
            If Str.Length = 6 Then charNumW = 7
            If Str.Length <> 0 And Str.Length <> 6 And Str.Length <> 5 And Str.Length <> 4 Then charNumW = Str.Length
        End If

        ' Each stroke runs from the top of the text line (Sy plus one text height) down to Sy. It
        ' spans x from Sx + k·p to Sx + (k+1)·p − D/iScale/2, with p = (W + D)/iScale/2. This
        ' block, at k = charNumW + 1, needs a negative value not ending in "000", with "9" as both
        ' the fourth and fifth characters from the right of sAverage3. It writes the fifth
        ' character from the right of sAvrGL3, placed 1.25 text heights below.
        If Val(WordStr) < 0 And dWk4 = 0 And Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Right(Hairetsu.sAverage3, 4), 1) = "9" And Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Right(Hairetsu.sAverage3, 5), 1) = "9" Then
            Ex = Sx + (charNumW + 3 + 1 + SetSpace - 3) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
            Ey = Sy + Hairetsu.siTxtTypeH / Hairetsu.iScale
            ptXX = Sx + (charNumW + 3 + 1 + SetSpace - 3 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
            ptYY = Sy
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Ex & " " & Ey & " " & ptXX & " " & ptYY
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            Ex = Sx + (charNumW + 3 + 1 + SetSpace - 3) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
            Ey = Sy - Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.25
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Ex & " " & Ey & " " & 1 & " " & 0 & " " & Chr(34) & Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Right(Hairetsu.sAvrGL3, 5), 1)
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        End If

        ' This block, at k = charNumW + 2, checks only the fourth character from the right, so it
        ' runs whenever the block above does. It writes the fourth character from the right of
        ' sAvrGL3.
        If Val(WordStr) < 0 And dWk4 = 0 And Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Right(Hairetsu.sAverage3, 4), 1) = "9" Then
            Ex = Sx + (charNumW + 3 + 1 + SetSpace - 2) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
            Ey = Sy + Hairetsu.siTxtTypeH / Hairetsu.iScale
            ptXX = Sx + (charNumW + 3 + 1 + SetSpace - 2 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
            ptYY = Sy
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Ex & " " & Ey & " " & ptXX & " " & ptYY
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            Ex = Sx + (charNumW + 3 + 1 + SetSpace - 2) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
            Ey = Sy - Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.25
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Ex & " " & Ey & " " & 1 & " " & 0 & " " & Chr(34) & Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Right(Hairetsu.sAvrGL3, 4), 1)
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        End If

        ' This block, at k = charNumW + 3, runs for every negative value not ending in "000" and
        ' writes the third character from the right of sAvrGL3.
        If Val(WordStr) < 0 And dWk4 = 0 Then
            Ex = Sx + (charNumW + 3 + 1 + SetSpace - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
            Ey = Sy + Hairetsu.siTxtTypeH / Hairetsu.iScale
            ptXX = Sx + (charNumW + 3 + 1 + SetSpace - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
            ptYY = Sy
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = Ex & " " & Ey & " " & ptXX & " " & ptYY
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

            Ex = Sx + (charNumW + 3 + 1 + SetSpace - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
            Ey = Sy - Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.25
            LayerCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(LayerCnt) = "ch " & Ex & " " & Ey & " " & 1 & " " & 0 & " " & Chr(34) & Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Right(Hairetsu.sAvrGL3, 3), 1)
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)
        End If

        ' Strokes at k = charNumW + 4, + 5 and + 6 are always drawn, with no character below.
        ' Example: charNumW 5, W 2.5, D 0.5 and iScale 0.01 give p = 150, so the first stroke runs
        ' from Sx + 1350 at the top to Sx + 1475 at Sy.
        Ex = Sx + (charNumW + 3 + 1 + SetSpace) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
        Ey = Sy + Hairetsu.siTxtTypeH / Hairetsu.iScale
        ptXX = Sx + (charNumW + 3 + 1 + SetSpace + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
        ptYY = Sy
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = Ex & " " & Ey & " " & ptXX & " " & ptYY
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        Ex = Sx + (charNumW + 3 + 1 + SetSpace + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
        Ey = Sy + Hairetsu.siTxtTypeH / Hairetsu.iScale
        ptXX = Sx + (charNumW + 3 + 1 + SetSpace + 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
        ptYY = Sy
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = Ex & " " & Ey & " " & ptXX & " " & ptYY
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        Ex = Sx + (charNumW + 3 + 1 + SetSpace + 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
        Ey = Sy + Hairetsu.siTxtTypeH / Hairetsu.iScale
        ptXX = Sx + (charNumW + 3 + 1 + SetSpace + 1 + 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
        ptYY = Sy
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = Ex & " " & Ey & " " & ptXX & " " & ptYY
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        ' The ground-level label and the sAvrGL3 value go at BtmSum3Pst 0 and 1.
        WordStr = "地盤面③"
        Sx = Hairetsu.stTable3.BtmSum3Pst(0).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.BtmSum3Pst(0).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        WordStr = Hairetsu.sAvrGL3
        Sx = Hairetsu.stTable3.BtmSum3Pst(1).ptX / Hairetsu.iScale + Lvl1Len
        Sy = Hairetsu.stTable3.BtmSum3Pst(1).ptY / Hairetsu.iScale
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "ch " & Sx & " " & Sy & " " & 1 & " " & 0 & " " & Chr(34) & WordStr
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)


        ' iColor 1 to 10 picks a grey level from 77 to 242; any other value leaves ColorNum at 0.
        ' The equal channels are packed as R + G·256 + B·65536, so iColor 1 gives 77 + 19712 +
        ' 5046272 = 5066061, written after "lc10 ".
        If Hairetsu.iColor = 1 Then
            ColorNum = 77
        ElseIf Hairetsu.iColor = 2 Then
            ColorNum = 103
        ElseIf Hairetsu.iColor = 3 Then
            ColorNum = 128
        ElseIf Hairetsu.iColor = 4 Then
            ColorNum = 166
        ElseIf Hairetsu.iColor = 5 Then
            ColorNum = 179
        ElseIf Hairetsu.iColor = 6 Then
            ColorNum = 191
        ElseIf Hairetsu.iColor = 7 Then
            ColorNum = 204
        ElseIf Hairetsu.iColor = 8 Then
            ColorNum = 217
        ElseIf Hairetsu.iColor = 9 Then
            ColorNum = 229
        ElseIf Hairetsu.iColor = 10 Then
            ColorNum = 242
        End If
        ColR = ColorNum
        ColG = ColorNum
        ColB = ColorNum

        Col3 = (ColR + (ColG * 256) + (ColB * 256 * 256)).ToString
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "lc10 " & Col3
        ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)


        ' Each view gets one "sl" fill entry of four corners taken from Square(0) and Square(1),
        ' written after the colour entry.
        For i = 0 To UBound(Hairetsu.stTouei3)
            Sx = Hairetsu.stTouei3(i).Square(0).StPoint.ptX
            Sy = Hairetsu.stTouei3(i).Square(0).StPoint.ptY
            Ex = Hairetsu.stTouei3(i).Square(0).EnPoint.ptX
            Ey = Hairetsu.stTouei3(i).Square(0).EnPoint.ptY

            dWkX = Hairetsu.stTouei3(i).Square(1).EnPoint.ptX
            dWkY = Hairetsu.stTouei3(i).Square(1).EnPoint.ptY
            dWk3 = Hairetsu.stTouei3(i).Square(1).StPoint.ptX
            dWk4 = Hairetsu.stTouei3(i).Square(1).StPoint.ptY

            LayerCnt = UBound(Hairetsu.sArrayJ)
            ' The corners run Square(0) start, Square(0) end, Square(1) end, Square(1) start. When
            ' both sides run the same way, the fill outline therefore goes round the shape without
            ' crossing. dWk3 and dWk4 only hold coordinates here.
            Hairetsu.sArrayJ(LayerCnt) = "sl " & Sx & " " & Sy & " " & Ex & " " & Ey & " " & dWkX & " " & dWkY & " " & dWk3 & " " & dWk4
            ReDim Preserve Hairetsu.sArrayJ(LayerCnt + 1)

        Next i


        ' The closing "#" fills the free last slot, so no empty entry is written to the file.
        LayerCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(LayerCnt) = "#"

        ' WriteAllLines replaces any existing file and uses the platform's default encoding.
        System.IO.File.WriteAllLines(Hairetsu.sFilePathJ, Hairetsu.sArrayJ, System.Text.Encoding.Default)

    End Sub
End Class
