' Splits a ground cross-section, held as a chain of line segments with matching height records, at
' the level dAnyLbl into two pieces, and supplies height-range checks and a polyline helper.
' SepFrmAnylbl finds where the profile first reaches the level and where it next leaves it, cuts
' the segments at those points, and writes the pieces into stLIneSp1_1/stTrape1_1 and
' stLIneSp1_2/stTrape1_2, each holding a segment along the level in opposite directions. ChckSep
' and ChckSep2 classify a section by the spread between its lowest and highest stored heights,
' ChckSep also testing dAnyLbl when iLblSet is ANYLBL. MaxLng copies segment start points into one
' of three polylines and raises the shared dMaxLng to the longest rounded segment length seen.
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '-------------------------------------------------------------------------------
    '　断面の分割チェック・確定
    '
    '　引数
    '　　stLine()：断面線の配列
    '-------------------------------------------------------------------------------
    Private Sub SepFrmAnylbl(stLine() As Hairetsu.Line, stTrape() As Hairetsu.Trape, ByVal sMinHgt As Single, ByRef iFrstNum As Integer)

        '○変数宣言------------------------------------------------------------------
        Dim ii, iKosu, iFlg1, iFlg2, iKosu1, iFlg3, iFlg4, iKosu2 As Integer
        ' dHeightS1 and dHeightE1 are reused with two meanings: in the two search loops they hold
        ' heights divided by 1000 and made relative to sMinHgt, while in the main splitting loop
        ' they hold the raw stored heights, so the split height there is rebuilt as dSepLbl * 1000
        ' + sMinHgt * 1000.
        Dim dPointSX, dPointSY, dPointEX, dPointEY, dHeightS1, dHeightE1, dHeightSS2, dHeightA3 As Double
        Dim dPointMX, dPointMY As Double
        Dim iFirst, iSecond As Integer
        Dim stLine1() As Hairetsu.Line
        Dim stTrape1() As Hairetsu.Trape
        Dim dLng, dKizLng As Double
        Dim dWkSH, dWkEH, dWkP, dWkA As Double
        Dim dSepLbl As Double                                           '入力地盤面の高さ

        '○処理----------------------------------------------------------------------
        iKosu = UBound(stLine)
        ' Upper bound of the doubled copy; for example four segments give iKosu = 3 and iKosu2 =
        ' 7, that is eight entries.
        iKosu2 = (iKosu + 1) * 2 - 1                            '断面数×２の数

        ' The local copies hold the profile twice in a row, so a scan can run past the last
        ' segment and carry on from segment 0; this lets the stretch between the two crossings
        ' wrap round the end of the profile.
        ReDim stLine1(iKosu2)
        ReDim stTrape1(iKosu2)
        ' These four result arrays are not local: they outlive the call and carry part 1
        ' (stLIneSp1_1/stTrape1_1) and part 2 (stLIneSp1_2/stTrape1_2) of the split section.
        ReDim stTrape1_1(iKosu2)       '分割した後の断面の配列を定義　隣同士で値に重複あり[2020/03/18]
        ReDim stTrape1_2(iKosu2)

        '高さを設定
        dSepLbl = Math.Round(dAnyLbl - sMinHgt, 3)

        '断面数を２倍[2020/04/20]
        For ii = 0 To iKosu
            stLine1(ii).StPoint.ptX = stLine(ii).StPoint.ptX                    'まず同じ数を作る
            stLine1(ii).StPoint.ptY = stLine(ii).StPoint.ptY
            stLine1(ii).EnPoint.ptX = stLine(ii).EnPoint.ptX
            stLine1(ii).EnPoint.ptY = stLine(ii).EnPoint.ptY
            stTrape1(ii).StHgt = stTrape(ii).StHgt
            stTrape1(ii).EnHgt = stTrape(ii).EnHgt
            stTrape1(ii).SameStHgt = stTrape(ii).SameStHgt
            stTrape1(ii).SameEnHgt = stTrape(ii).SameEnHgt
            stTrape1(ii).PreHgt = stTrape(ii).PreHgt
            stTrape1(ii).AftHgt = stTrape(ii).AftHgt
            stTrape1(ii).Lngth = stTrape(ii).Lngth
        Next
        '前の断面の開始位置を最後まで作る　[2020/03/23]
        For ii = 0 To iKosu
            ' Second copy, identical to the first, so segment k sits at both k and k + iKosu + 1.
            stLine1(iKosu + ii + 1).StPoint.ptX = stLine(ii).StPoint.ptX
            stLine1(iKosu + ii + 1).StPoint.ptY = stLine(ii).StPoint.ptY

            stLine1(iKosu + ii + 1).EnPoint.ptX = stLine(ii).EnPoint.ptX
            stLine1(iKosu + ii + 1).EnPoint.ptY = stLine(ii).EnPoint.ptY
            stTrape1(iKosu + ii + 1).StHgt = stTrape(ii).StHgt
            stTrape1(iKosu + ii + 1).EnHgt = stTrape(ii).EnHgt
            stTrape1(iKosu + ii + 1).SameStHgt = stTrape(ii).SameStHgt
            stTrape1(iKosu + ii + 1).SameEnHgt = stTrape(ii).SameEnHgt
            stTrape1(iKosu + ii + 1).PreHgt = stTrape(ii).PreHgt
            stTrape1(iKosu + ii + 1).AftHgt = stTrape(ii).AftHgt
            stTrape1(iKosu + ii + 1).Lngth = stTrape(ii).Lngth
        Next

        For ii = 0 To iKosu2
            ' Stored heights are divided by 1000 and offset by sMinHgt so they are compared with
            ' dSepLbl, which is dAnyLbl relative to the same minimum; both are rounded to the
            ' millimetre so that a point on the level compares equal to it.
            dHeightS1 = Math.Round(stTrape1(ii).StHgt / 1000 - sMinHgt, 3)
            dHeightE1 = Math.Round(stTrape1(ii).EnHgt / 1000 - sMinHgt, 3)
            dHeightSS2 = Math.Round(stTrape1(ii).SameEnHgt / 1000 - sMinHgt, 3)
            dHeightA3 = Math.Round(stTrape1(ii).AftHgt / 1000 - sMinHgt, 3)

            ' First search: iFlg2 = 3 when a segment ends at or below the level and its SameEnHgt
            ' (or, with the end exactly on the level, AftHgt) meets or passes it; iFlg2 = 2 when
            ' the segment itself rises across the level. The two copies are identical, so any
            ' match is found in the first copy, which keeps iFlg1 <= iKosu and the main loop's
            ' last index iFlg1 + iKosu + 1 inside the arrays.
            If dHeightE1 < dSepLbl And dHeightSS2 = dSepLbl Then
                iFlg1 = ii
                iFlg2 = 3
                iKosu1 = 1
                Exit For
            ElseIf dHeightE1 <= dSepLbl And dHeightSS2 > dSepLbl Then
                iFlg1 = ii
                iFlg2 = 3
                iKosu1 = 1
                Exit For
            ElseIf dHeightS1 <= dSepLbl And dHeightE1 = dSepLbl And dHeightSS2 = dSepLbl And dHeightA3 > dSepLbl Then
                iFlg1 = ii
                iFlg2 = 3
                iKosu1 = 1
                Exit For
            ElseIf dHeightS1 < dSepLbl And dHeightE1 > dSepLbl Then
                iFlg1 = ii
                iFlg2 = 2
                iKosu1 = 1
                Exit For
            End If
        Next

        ' Second search starts after iFlg1 and may run into the second copy: iFlg4 = 1 when a
        ' segment starts below the level with SameStHgt at or above it, or starts exactly on the
        ' level and falls; iFlg4 = 2 when it falls across the level. iKosu1 reaches 2 only when
        ' both searches match; if the first finds nothing, iFlg1 stays 0 and iKosu1 is at most 1.
        For ii = iFlg1 + 1 To iKosu2
            dHeightS1 = Math.Round(stTrape1(ii).StHgt / 1000 - sMinHgt, 3)
            dHeightE1 = Math.Round(stTrape1(ii).EnHgt / 1000 - sMinHgt, 3)
            dHeightSS2 = Math.Round(stTrape1(ii).SameStHgt / 1000 - sMinHgt, 3)
            If dHeightSS2 >= dSepLbl And dHeightS1 < dSepLbl Then
                iFlg3 = ii
                iFlg4 = 1
                iKosu1 = iKosu1 + 1         '平場の数と区分数の合計[2020/03/23]
                Exit For
            ElseIf dHeightS1 = dSepLbl And dHeightE1 < dSepLbl Then
                iFlg3 = ii
                iFlg4 = 1
                iKosu1 = iKosu1 + 1
                Exit For
            ElseIf dHeightS1 > dSepLbl And dHeightE1 < dSepLbl Then
                iFlg3 = ii
                iFlg4 = 2
                iKosu1 = iKosu1 + 1
                Exit For
            End If
        Next

        '分割をした断面配列を格納する
        ReDim stLIneSp1_1(iKosu + 1 + 1)                                              'EXCELに出力するときは配列が１から始まる。面倒。[2020/04/21]
        ' Both parts get iKosu + 3 slots here; the splitting loop fills them and the trim at its
        ' end cuts them to the entries actually written.
        ReDim stLIneSp1_2(iKosu + 1 + 1)

        '１つ目の断面の区間が打ち切った場合
        If iKosu1 = 2 Then
            '地盤面,平場より上の場合
            iFirst = 0
            iSecond = 0
            ' Runs iKosu + 2 times: one full circuit starting at segment iFlg1, plus a second
            ' visit to segment iFlg1 from the second copy. Segments between the two crossings go
            ' to part 2, segments after the return crossing go back to part 1.
            For ii = iFlg1 To iFlg1 + iKosu + 1                                                                                             'MIN地盤面より上の処理
                dPointSX = stLine1(ii).StPoint.ptX
                dPointSY = stLine1(ii).StPoint.ptY
                dPointEX = stLine1(ii).EnPoint.ptX
                dPointEY = stLine1(ii).EnPoint.ptY
                ' Raw stored heights; for example dSepLbl = 2.5 and sMinHgt = 10 make the absolute
                ' split height compared and stored below 12500.
                dHeightS1 = stTrape1(ii).StHgt
                dHeightE1 = stTrape1(ii).EnHgt
                dKizLng = stTrape1(ii).Lngth

                If (ii = iKosu + 1 And iFlg1 > 0) Or ii = 0 Then          '前の高さと後の高さを記録するために必要なため継続。[2020/03/18]
                    ' iFirst here is the number of stLIneSp1_1 entries written before segment 0
                    ' is stored: at ii = 0 when the loop starts on it, else at its second copy.
                    iFrstNum = iFirst
                End If

                If ii = iFlg1 Then

                    If iFlg2 = 3 Then               'iflg2=3の処理。地面と交わることの含まない処理 [2020/03/19]
                        '地盤高スタート点が地盤面より上に来る場合
                        If dHeightE1 < dHeightS1 AndAlso dHeightS1 > (dSepLbl) * 1000 + sMinHgt * 1000 Then
                            ' The crossing is measured down from the start by (S - split height)
                            ' of the drop, so the new start sits at the absolute split height. For
                            ' example, S=5000, E=1000, dSepLbl=2 and sMinHgt=1 give
                            ' (5000-3000)/4000 = 0.5, the midpoint, with a start height of 3000.
                            dPointMX = dPointSX + (dPointEX - dPointSX) * (dHeightS1 - ((dSepLbl) * 1000 + sMinHgt * 1000)) / (dHeightS1 - dHeightE1)
                            dPointMY = dPointSY + (dPointEY - dPointSY) * (dHeightS1 - ((dSepLbl) * 1000 + sMinHgt * 1000)) / (dHeightS1 - dHeightE1)
                            stTrape1_1(iFirst).StHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                            stTrape1_1(iFirst).EnHgt = dHeightE1
                            stLIneSp1_1(iFirst).StPoint.ptX = dPointMX
                            stLIneSp1_1(iFirst).StPoint.ptY = dPointMY
                            stLIneSp1_1(iFirst).EnPoint.ptX = dPointEX
                            stLIneSp1_1(iFirst).EnPoint.ptY = dPointEY
                            ' The length is rounded through a three-decimal string: a distance of
                            ' 1234.5678 becomes 1.2345678, then "1.235", then 1235. SqrSum is the
                            ' mean of the two heights times that length, e.g. heights 3000 and
                            ' 1000 over 2000 give 4,000,000.
                            dLng = Val(Format(Math.Sqrt((dPointMX - dPointEX) ^ 2 + (dPointMY - dPointEY) ^ 2) / 1000, "0.000")) * 1000
                            stTrape1_1(iFirst).SqrSum = (stTrape1_1(iFirst).StHgt + stTrape1_1(iFirst).EnHgt) / 2 * dLng
                            stTrape1_1(iFirst).Lngth = dLng
                            iFirst = iFirst + 1
                        Else
                            ' Otherwise the segment goes into part 1 whole, with its stored
                            ' length.
                            stLIneSp1_1(iFirst).StPoint.ptX = dPointSX
                            stLIneSp1_1(iFirst).StPoint.ptY = dPointSY
                            stLIneSp1_1(iFirst).EnPoint.ptX = dPointEX
                            stLIneSp1_1(iFirst).EnPoint.ptY = dPointEY
                            stTrape1_1(iFirst).StHgt = dHeightS1
                            stTrape1_1(iFirst).EnHgt = dHeightE1
                            stTrape1_1(iFirst).SqrSum = (stTrape1_1(iFirst).StHgt + stTrape1_1(iFirst).EnHgt) / 2 * dKizLng
                            stTrape1_1(iFirst).Lngth = dKizLng
                            iFirst = iFirst + 1
                        End If
                        ' Starts the level segment of part 1: only its start point and height are
                        ' set here. Its end point, end height and length are filled in at the
                        ' return segment through the fixed index 1, which matches because exactly
                        ' one entry was written before it.
                        stLIneSp1_1(iFirst).StPoint.ptX = dPointEX
                        stLIneSp1_1(iFirst).StPoint.ptY = dPointEY
                        stTrape1_1(iFirst).StHgt = (dSepLbl) * 1000 + sMinHgt * 1000


                        iFirst = iFirst + 1
                        ' Part 2 entry 0 is the same level segment in reverse: its end point is
                        ' set now, and its start point, start height and length are set at the
                        ' return segment.
                        stLIneSp1_2(iSecond).EnPoint.ptX = dPointEX
                        stLIneSp1_2(iSecond).EnPoint.ptY = dPointEY
                        stTrape1_2(iSecond).EnHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        iSecond = iSecond + 1

                    ElseIf iFlg2 = 2 Then           'iflg2=2の処理。地面と交わることを含む処理 [2020/03/19]

                        ' Both differences are positive for a rising crossing; for example a
                        ' relative start of 1, end of 4 and level of 2 give dWkA = 1 and dWkP = 2,
                        ' so the crossing lies one third of the way from start to end.
                        dWkA = dSepLbl - (stTrape1(ii).StHgt / 1000 - sMinHgt)               '前高さと地面との差[2020/04/15]
                        dWkP = stTrape1(ii).EnHgt / 1000 - sMinHgt - dSepLbl                 '後高さと地面との差[2020/04/15]

                        dPointMX = dPointSX + (dPointEX - dPointSX) * dWkA / (dWkA + dWkP)
                        dPointMY = dPointSY + (dPointEY - dPointSY) * dWkA / (dWkA + dWkP)
                        ' The piece from the start up to the crossing goes to part 1; after the
                        ' level placeholders, part 2 gets the piece from the crossing to the end
                        ' as its index 1.
                        stLIneSp1_1(iFirst).StPoint.ptX = dPointSX
                        stLIneSp1_1(iFirst).StPoint.ptY = dPointSY
                        stLIneSp1_1(iFirst).EnPoint.ptX = dPointMX
                        stLIneSp1_1(iFirst).EnPoint.ptY = dPointMY
                        stTrape1_1(iFirst).StHgt = dHeightS1
                        stTrape1_1(iFirst).EnHgt = (dSepLbl) * 1000 + sMinHgt * 1000

                        dLng = Val(Format(Math.Sqrt((dPointMX - dPointSX) ^ 2 + (dPointMY - dPointSY) ^ 2) / 1000, "0.000")) * 1000
                        stTrape1_1(iFirst).SqrSum = (stTrape1_1(iFirst).StHgt + stTrape1_1(iFirst).EnHgt) / 2 * dLng
                        stTrape1_1(iFirst).Lngth = dLng

                        iFirst = iFirst + 1

                        stLIneSp1_1(iFirst).StPoint.ptX = dPointMX
                        stLIneSp1_1(iFirst).StPoint.ptY = dPointMY
                        stTrape1_1(iFirst).StHgt = (dSepLbl) * 1000 + sMinHgt * 1000

                        iFirst = iFirst + 1

                        stLIneSp1_2(iSecond).EnPoint.ptX = dPointMX
                        stLIneSp1_2(iSecond).EnPoint.ptY = dPointMY
                        stTrape1_2(iSecond).EnHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        iSecond = iSecond + 1

                        stLIneSp1_2(iSecond).StPoint.ptX = dPointMX
                        stLIneSp1_2(iSecond).StPoint.ptY = dPointMY
                        stLIneSp1_2(iSecond).EnPoint.ptX = dPointEX
                        stLIneSp1_2(iSecond).EnPoint.ptY = dPointEY
                        stTrape1_2(iSecond).StHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        stTrape1_2(iSecond).EnHgt = dHeightE1
                        dLng = Val(Format(Math.Sqrt((dPointMX - dPointEX) ^ 2 + (dPointMY - dPointEY) ^ 2) / 1000, "0.000")) * 1000
                        stTrape1_2(iSecond).SqrSum = (stTrape1_2(iSecond).StHgt + stTrape1_2(iSecond).EnHgt) / 2 * dLng
                        stTrape1_2(iSecond).Lngth = dLng
                        iSecond = iSecond + 1
                    End If

                ElseIf ii < iFlg3 Then
                    '地盤面より下の処理
                    stLIneSp1_2(iSecond).StPoint.ptX = dPointSX
                    stLIneSp1_2(iSecond).StPoint.ptY = dPointSY
                    stLIneSp1_2(iSecond).EnPoint.ptX = dPointEX
                    stLIneSp1_2(iSecond).EnPoint.ptY = dPointEY
                    stTrape1_2(iSecond).StHgt = dHeightS1
                    stTrape1_2(iSecond).EnHgt = dHeightE1
                    stTrape1_2(iSecond).SqrSum = (stTrape1_2(iSecond).StHgt + stTrape1_2(iSecond).EnHgt) / 2 * dKizLng
                    stTrape1_2(iSecond).Lngth = dKizLng
                    iSecond = iSecond + 1
                ElseIf ii = iFlg3 Then
                    ' With iFlg4 = 1 the return point is this segment's own start point, so no
                    ' interpolation is done.
                    If iFlg4 = 1 Then       '平場に地面高が該当するとき
                        '地盤が平場の値と一致した場合
                        dWkSH = dPointSX : dWkEH = dPointSY

                        ' Completes the two level placeholders: part 1 index 1 runs from the first
                        ' crossing to the return point and part 2 index 0 runs back the other way.
                        ' Both ends are at the split height, so SqrSum is that height times the
                        ' length.
                        stLIneSp1_1(1).EnPoint.ptX = dWkSH
                        stLIneSp1_1(1).EnPoint.ptY = dWkEH
                        stTrape1_1(1).EnHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        dLng = Val(Format(Math.Sqrt((stLIneSp1_1(1).StPoint.ptX - dWkSH) ^ 2 + (stLIneSp1_1(1).StPoint.ptY - dWkEH) ^ 2) / 1000, "0.000")) * 1000
                        stTrape1_1(1).SqrSum = (stTrape1_1(1).StHgt + stTrape1_1(1).EnHgt) / 2 * dLng
                        stTrape1_1(1).Lngth = dLng

                        stLIneSp1_2(0).StPoint.ptX = dWkSH
                        stLIneSp1_2(0).StPoint.ptY = dWkEH
                        stTrape1_2(0).StHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        dLng = Val(Format(Math.Sqrt((stLIneSp1_2(0).EnPoint.ptX - dWkSH) ^ 2 + (stLIneSp1_2(0).EnPoint.ptY - dWkEH) ^ 2) / 1000, "0.000")) * 1000
                        stTrape1_2(0).SqrSum = (stTrape1_2(0).StHgt + stTrape1_2(0).EnHgt) / 2 * dLng
                        stTrape1_2(0).Lngth = dLng

                        ' The whole return segment then continues part 1 with its original heights
                        ' and length.
                        stLIneSp1_1(iFirst).StPoint.ptX = dWkSH
                        stLIneSp1_1(iFirst).StPoint.ptY = dWkEH
                        stLIneSp1_1(iFirst).EnPoint.ptX = dPointEX
                        stLIneSp1_1(iFirst).EnPoint.ptY = dPointEY
                        stTrape1_1(iFirst).StHgt = dHeightS1
                        stTrape1_1(iFirst).EnHgt = dHeightE1
                        stTrape1_1(iFirst).SqrSum = (stTrape1_1(iFirst).StHgt + stTrape1_1(iFirst).EnHgt) / 2 * dKizLng
                        stTrape1_1(iFirst).Lngth = dKizLng
                        iFirst = iFirst + 1
                    ElseIf iFlg4 = 2 Then
                        ' For a falling crossing dWkP is how far the start lies above the level
                        ' and dWkA how far the end lies below. The return point sits dWkA / (dWkP
                        ' + dWkA) of the way from the end back toward the start: start 4, end 1
                        ' and level 2 give 1/3, and 1 + (4 - 1) / 3 = 2 lands on the level.
                        dWkP = (stTrape1(ii).StHgt / 1000 - sMinHgt) - dSepLbl                      '前の高さと地面との差[2020/04/15]
                        dWkA = dSepLbl - (stTrape1(ii).EnHgt / 1000 - sMinHgt)                      '後ろの高さと地面との差[2020/04/15]

                        dWkSH = dPointEX + (dPointSX - dPointEX) * dWkA / (dWkP + dWkA)             'dWkAとdWkPとを逆にしたことで、地面から始まっているのはわかるが、Phthonとの不整合がわからない
                        dWkEH = dPointEY + (dPointSY - dPointEY) * dWkA / (dWkP + dWkA)

                        stLIneSp1_1(1).EnPoint.ptX = dWkSH
                        stLIneSp1_1(1).EnPoint.ptY = dWkEH
                        stTrape1_1(1).EnHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        dLng = Val(Format(Math.Sqrt((stLIneSp1_1(1).StPoint.ptX - dWkSH) ^ 2 + (stLIneSp1_1(1).StPoint.ptY - dWkEH) ^ 2) / 1000, "0.000")) * 1000
                        stTrape1_1(1).SqrSum = (stTrape1_1(1).StHgt + stTrape1_1(1).EnHgt) / 2 * dLng
                        stTrape1_1(1).Lngth = dLng

                        ' The segment is cut at the return point: the part after it continues part
                        ' 1 from the split height, and the part before it closes part 2.
                        stLIneSp1_1(iFirst).StPoint.ptX = dWkSH
                        stLIneSp1_1(iFirst).StPoint.ptY = dWkEH
                        stLIneSp1_1(iFirst).EnPoint.ptX = dPointEX
                        stLIneSp1_1(iFirst).EnPoint.ptY = dPointEY
                        stTrape1_1(iFirst).StHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        stTrape1_1(iFirst).EnHgt = dHeightE1
                        dLng = Val(Format(Math.Sqrt((dWkSH - dPointEX) ^ 2 + (dWkEH - dPointEY) ^ 2) / 1000, "0.000")) * 1000
                        stTrape1_1(iFirst).SqrSum = (stTrape1_1(iFirst).StHgt + stTrape1_1(iFirst).EnHgt) / 2 * dLng
                        stTrape1_1(iFirst).Lngth = dLng
                        iFirst = iFirst + 1

                        stLIneSp1_2(0).StPoint.ptX = dWkSH
                        stLIneSp1_2(0).StPoint.ptY = dWkEH
                        stTrape1_2(0).StHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        dLng = Val(Format(Math.Sqrt((stLIneSp1_2(0).EnPoint.ptX - dWkSH) ^ 2 + (stLIneSp1_2(0).EnPoint.ptY - dWkEH) ^ 2) / 1000, "0.000")) * 1000
                        stTrape1_2(0).SqrSum = (stTrape1_2(0).StHgt + stTrape1_2(0).EnHgt) / 2 * dLng
                        stTrape1_2(0).Lngth = dLng

                        stLIneSp1_2(iSecond).StPoint.ptX = dPointSX
                        stLIneSp1_2(iSecond).StPoint.ptY = dPointSY
                        stLIneSp1_2(iSecond).EnPoint.ptX = dWkSH
                        stLIneSp1_2(iSecond).EnPoint.ptY = dWkEH
                        stTrape1_2(iSecond).StHgt = dHeightS1
                        stTrape1_2(iSecond).EnHgt = (dSepLbl) * 1000 + sMinHgt * 1000
                        dLng = Val(Format(Math.Sqrt((dWkSH - dPointSX) ^ 2 + (dWkEH - dPointSY) ^ 2) / 1000, "0.000")) * 1000
                        stTrape1_2(iSecond).SqrSum = (stTrape1_2(iSecond).StHgt + stTrape1_2(iSecond).EnHgt) / 2 * dLng
                        stTrape1_2(iSecond).Lngth = dLng

                        iSecond = iSecond + 1
                    End If
                ElseIf ii > iFlg3 Then
                    ' After the return crossing, segments go back into part 1, including those
                    ' reached through the second copy.
                    stLIneSp1_1(iFirst).StPoint.ptX = dPointSX
                    stLIneSp1_1(iFirst).StPoint.ptY = dPointSY
                    stLIneSp1_1(iFirst).EnPoint.ptX = dPointEX
                    stLIneSp1_1(iFirst).EnPoint.ptY = dPointEY
                    stTrape1_1(iFirst).StHgt = dHeightS1
                    stTrape1_1(iFirst).EnHgt = dHeightE1
                    stTrape1_1(iFirst).SqrSum = (stTrape1_1(iFirst).StHgt + stTrape1_1(iFirst).EnHgt) / 2 * dKizLng
                    stTrape1_1(iFirst).Lngth = dKizLng
                    iFirst = iFirst + 1

                End If
            Next

            ' Part 1 keeps entries 0 to iFirst - 2, dropping the last one written; when iFlg3
            ' comes before the final index, that entry is the second visit of segment iFlg1, which
            ' was already handled at the start of the loop. Part 2 keeps every entry written.
            ReDim Preserve stLIneSp1_1(0 To iFirst - 2)
            ReDim Preserve stLIneSp1_2(0 To iSecond - 1)
            ReDim Preserve stTrape1_1(0 To iFirst - 2)
            ReDim Preserve stTrape1_2(0 To iSecond - 1)

        Else
            ' Reached when either crossing was not found. The message is shown, Purge is called
            ' and the form is closed; the result arrays keep the sizes set above, with default
            ' values.
            MessageBox.Show("分割線を特定できませんでした。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Purge()
            Me.Close()

            Exit Sub

        End If

    End Sub

    '-------------------------------------------------------------------------------
    '　分割地盤面から下に高低差が3m以内の断面のみ分割処理を通す調査
    '
    '　引数
    '　　sTrape：切れば最大として作ってある高さの値が入っている配列
    '-------------------------------------------------------------------------------
    Private Function ChckSep(stTrape() As Hairetsu.Trape, ByVal flg As Integer) As Boolean

        '○変数宣言------------------------------------------------------------------
        Dim ii As Integer
        ' Finds the lowest and highest of all start and end heights, divided by 1000, then rejects
        ' the section when the height spread exceeds 3. When iLblSet is ANYLBL it also rejects
        ' with flg = 1 if dAnyLbl is below the highest point, and with flg = 2 if dAnyLbl is above
        ' the lowest point.
        Dim dHeightS1, dHeightE1 As Double
        ' Minimum and maximum are Single, so each height is rounded to single precision before the
        ' range tests.
        Dim dHeighMi, dHeighMX As Single
        '○処理----------------------------------------------------------------------
        '最大値と最小値を設定
        dHeighMi = 1000
        ' Starting values that the first heights replace, as long as they lie between -1000 and
        ' 1000 after division.
        dHeighMX = -1000

        For ii = 0 To UBound(stTrape)
            dHeightS1 = stTrape(ii).StHgt / 1000
            dHeightE1 = stTrape(ii).EnHgt / 1000

            If dHeighMi > dHeightS1 Then
                dHeighMi = dHeightS1
            End If
            If dHeighMi > dHeightE1 Then
                dHeighMi = dHeightE1
            End If

            If dHeighMX < dHeightS1 Then
                dHeighMX = dHeightS1
            End If
            If dHeighMX < dHeightE1 Then
                dHeighMX = dHeightE1
            End If
        Next
        'セパレート地盤面を含んでいる断面の処理
        If iLblSet = LEBEL_SET.ANYLBL And flg = 1 And dAnyLbl < dHeighMX Then
            ' For example heights from 2000 to 5500 give a spread of 3.5 and return False, while
            ' 2000 to 4500 give 2.5 and return True unless a dAnyLbl test fails first.
            ChckSep = False
        ElseIf iLblSet = LEBEL_SET.ANYLBL And flg = 2 And dAnyLbl > dHeighMi Then
            ChckSep = False
        ElseIf dHeighMX - dHeighMi > 3 Then
            ChckSep = False
        Else
            ChckSep = True
        End If

    End Function

    '-------------------------------------------------------------------------------
    '　高低差が3mを超え6m以内の断面かどうかの調査
    '
    '　引数
    '　　sTrape：切れば最大として作ってある高さの値が入っている配列
    '-------------------------------------------------------------------------------
    Private Function ChckSep2(stTrape() As Hairetsu.Trape) As Boolean

        '○変数宣言------------------------------------------------------------------
        Dim ii As Integer
        ' Same minimum and maximum search as ChckSep, without any level test, returning True only
        ' when the spread is above 3 and at most 6.
        Dim dHeightS1, dHeightE1 As Double
        Dim dHeighMi, dHeighMX As Single
        '○処理----------------------------------------------------------------------
        '最大値と最小値を設定
        dHeighMi = 1000
        dHeighMX = -1000

        For ii = 0 To UBound(stTrape)
            dHeightS1 = stTrape(ii).StHgt / 1000
            dHeightE1 = stTrape(ii).EnHgt / 1000

            If dHeighMi > dHeightS1 Then
                dHeighMi = dHeightS1
            End If
            If dHeighMi > dHeightE1 Then
                dHeighMi = dHeightE1
            End If

            If dHeighMX < dHeightS1 Then
                dHeighMX = dHeightS1
            End If
            If dHeighMX < dHeightE1 Then
                dHeighMX = dHeightE1
            End If
        Next

        ' Boundary example: a spread of exactly 3 returns False and exactly 6 returns True, after
        ' the single-precision rounding of the bounds.
        If (dHeighMX - dHeighMi) > 3 And (dHeighMX - dHeighMi) <= 6 Then
            ChckSep2 = True
        Else
            ChckSep2 = False
        End If

    End Function

    '-------------------------------------------------------------------------------
    '　断面の最大長さをサブルーチン側からも返せるようにする調査
    '
    '　引数
    '  　stLIne()：断面線の長さ（最大となっている）
    '-------------------------------------------------------------------------------
    Private Sub MaxLng(stLine() As Hairetsu.Line, ByVal N As Integer)

        '○変数宣言------------------------------------------------------------------
        Dim ii As Integer
        ' N selects stPolyline1, stPolyline2 or stPolyline3 as the target; any other N fills no
        ' polyline, and only dMaxLng is updated.
        Dim dPointSX, dPointSY, dPointEX, dPointEY As Double


        '○処理----------------------------------------------------------------------
        If N = 1 Then
            ' ReDim without Preserve discards the earlier contents and gives one point per
            ' segment.
            ReDim stPolyline1(UBound(stLine))
        ElseIf N = 2 Then
            ReDim stPolyline2(UBound(stLine))
        ElseIf N = 3 Then
            ReDim stPolyline3(UBound(stLine))
        End If

        '画層1の処理
        For ii = 0 To UBound(stLine)
            ' Only start points are stored, so the last segment's end point is not added to the
            ' polyline.
            dPointSX = stLine(ii).StPoint.ptX
            dPointSY = stLine(ii).StPoint.ptY
            dPointEX = stLine(ii).EnPoint.ptX
            dPointEY = stLine(ii).EnPoint.ptY

            If N = 1 Then
                stPolyline1(ii).ptX = dPointSX
                stPolyline1(ii).ptY = dPointSY
            ElseIf N = 2 Then
                stPolyline2(ii).ptX = dPointSX
                stPolyline2(ii).ptY = dPointSY
            ElseIf N = 3 Then
                stPolyline3(ii).ptX = dPointSX
                stPolyline3(ii).ptY = dPointSY
            End If

            ' Uses the same three-decimal rounding as the split lengths. dMaxLng is never reset
            ' here, so it keeps the largest length across all calls.
            If dMaxLng < (Val(Format(Math.Sqrt((dPointEX - dPointSX) ^ 2 + (dPointEY - dPointSY) ^ 2) / 1000, "0.000")) * 1000) Then
                dMaxLng = Val(Format(Math.Sqrt((dPointEX - dPointSX) ^ 2 + (dPointEY - dPointSY) ^ 2) / 1000, "0.000")) * 1000
            End If
        Next


    End Sub
End Class
