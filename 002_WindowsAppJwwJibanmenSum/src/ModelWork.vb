''' <summary>
''' Computes the layout of a summary table into stTable from the current text size and row count,
''' without drawing anything. Lengths are in units of one third of the text height (vertical) or
''' width (horizontal). The table starts at the origin and grows downward in negative Y. It has one
''' header band, one band per table entry and three summary bands, each 4 units tall. Each text
''' anchor sits 0.4 units above its band's lower rule.
''' </summary>
Module ModelWork
    ''' <summary>
    ''' A True ACADflg raises every text anchor by 0.15 text heights; False leaves anchors on the
    ''' computed baselines.
    ''' </summary>
    Sub TableMake(ACADflg As Boolean)
        Dim i As Integer
        Dim iCnt As Integer
        Dim iRows As Integer
        Dim dBaseH As Double = siTxtTypeH / 3
        Dim dBaseW As Double = siTxtTypeW / 3
        Dim dHshtL As Single
        If ACADflg = True Then dHshtL = siTxtTypeH * 0.15 Else dHshtL = 0
        iCnt = iTblNum - 1
        ' Example: iTblNum 3 gives iCnt 2 and iRows 7, so eight rules bound seven bands: header,
        ' three data and three summary bands. With iTblNum 0, iCnt is -1, CntnsPst is empty and
        ' the data loop is skipped.
        iRows = 2 + iCnt + 3
        ReDim stTable.Rows(iRows), stTable.Columns(4)
        ReDim stTable.TopMdsPst(2), stTable.CntnsPst(iCnt, 2)
        ReDim stTable.BtmSum1Pst(2), stTable.BtmSum2Pst(2), stTable.BtmSum3Pst(1)
        '罫線
        For i = 0 To iRows
            stTable.Rows(i).StPoint.ptX = 0 * dBaseW
            stTable.Rows(i).StPoint.ptY = (-4 * i) * dBaseH
            stTable.Rows(i).EnPoint.ptX = 75 * dBaseW
            stTable.Rows(i).EnPoint.ptY = (-4 * i) * dBaseH
        Next i
        ' Columns 0 and 3 are full-height borders. Columns 1 and 2 stop at rule iRows-2, so they
        ' do not divide the last two bands, while column 4 divides only those two. With iRows 7,
        ' that boundary is at y -20 units and the bottom is at -28.
        stTable.Columns(0).StPoint.ptX = 0
        stTable.Columns(0).StPoint.ptY = 0
        stTable.Columns(0).EnPoint.ptX = 0
        stTable.Columns(0).EnPoint.ptY = (-4 * iRows) * dBaseH
        stTable.Columns(1).StPoint.ptX = 14 * dBaseW
        stTable.Columns(1).StPoint.ptY = 0
        stTable.Columns(1).EnPoint.ptX = 14 * dBaseW
        stTable.Columns(1).EnPoint.ptY = (-4 * iRows + 8) * dBaseH
        stTable.Columns(2).StPoint.ptX = 40 * dBaseW
        stTable.Columns(2).StPoint.ptY = 0
        stTable.Columns(2).EnPoint.ptX = 40 * dBaseW
        stTable.Columns(2).EnPoint.ptY = (-4 * iRows + 8) * dBaseH
        stTable.Columns(3).StPoint.ptX = 75 * dBaseW
        stTable.Columns(3).StPoint.ptY = 0
        stTable.Columns(3).EnPoint.ptX = 75 * dBaseW
        stTable.Columns(3).EnPoint.ptY = (-4 * iRows) * dBaseH
        stTable.Columns(4).StPoint.ptX = 20 * dBaseW
        stTable.Columns(4).StPoint.ptY = (-4 * iRows + 8) * dBaseH
        stTable.Columns(4).EnPoint.ptX = 20 * dBaseW
        stTable.Columns(4).EnPoint.ptY = (-4 * iRows) * dBaseH
        'トップ文字列
        stTable.TopMdsPst(0).ptX = 2 * dBaseW
        stTable.TopMdsPst(0).ptY = -3.6 * dBaseH + dHshtL
        stTable.TopMdsPst(1).ptX = 21.5 * dBaseW
        stTable.TopMdsPst(1).ptY = -3.6 * dBaseH + dHshtL
        stTable.TopMdsPst(2).ptX = 51 * dBaseW
        stTable.TopMdsPst(2).ptY = -3.6 * dBaseH + dHshtL
        'カウンツ値
        For i = 0 To iCnt
            stTable.CntnsPst(i, 0).ptX = 6 * dBaseW
            stTable.CntnsPst(i, 0).ptY = (-4 - 4 * i - 3.6) * dBaseH + dHshtL
            stTable.CntnsPst(i, 1).ptX = 21.5 * dBaseW
            stTable.CntnsPst(i, 1).ptY = (-4 - 4 * i - 3.6) * dBaseH + dHshtL
            stTable.CntnsPst(i, 2).ptX = 50 * dBaseW
            stTable.CntnsPst(i, 2).ptY = (-4 - 4 * i - 3.6) * dBaseH + dHshtL
        Next i
        '小計（右）１
        stTable.BtmSum1Pst(0).ptX = 5.5 * dBaseW
        stTable.BtmSum1Pst(0).ptY = (-4 * (iRows - 2) + 0.4) * dBaseH + dHshtL
        stTable.BtmSum1Pst(1).ptX = 21.5 * dBaseW
        stTable.BtmSum1Pst(1).ptY = (-4 * (iRows - 2) + 0.4) * dBaseH + dHshtL
        stTable.BtmSum1Pst(2).ptX = 50 * dBaseW
        stTable.BtmSum1Pst(2).ptY = (-4 * (iRows - 2) + 0.4) * dBaseH + dHshtL
        '小計（右）２
        stTable.BtmSum2Pst(0).ptX = 2 * dBaseW
        stTable.BtmSum2Pst(0).ptY = (-4 * (iRows - 1) + 0.4) * dBaseH + dHshtL
        stTable.BtmSum2Pst(1).ptX = 21.5 * dBaseW
        stTable.BtmSum2Pst(1).ptY = (-4 * (iRows - 1) + 0.4) * dBaseH + dHshtL
        stTable.BtmSum2Pst(2).ptX = 59.5 * dBaseW
        stTable.BtmSum2Pst(2).ptY = (-4 * (iRows - 1) + 0.4) * dBaseH + dHshtL
        '小計（右）３
        stTable.BtmSum3Pst(0).ptX = 2 * dBaseW
        stTable.BtmSum3Pst(0).ptY = (-4 * iRows + 0.4) * dBaseH + dHshtL
        stTable.BtmSum3Pst(1).ptX = 32 * dBaseW
        stTable.BtmSum3Pst(1).ptY = (-4 * iRows + 0.4) * dBaseH + dHshtL
    End Sub
End Module
