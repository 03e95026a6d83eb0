' Reads a settings text file line by line and picks values out by the two- or three-letter prefix
' that starts each line. TextIn sets the layer group and text type from single-character lines,
' turns the "hs" layer-scale line into iScale, splits the "hcw", "hch" and "hcd" lines into ten
' strings each, and links the point lines into a closed chain of segments in stLine. TextOprtn
' then reads the sCW, sCH and sCD arrays that TextIn filled, indexed by text type, so TextIn must
' run first.
Partial Public Class TextWork
    ''' <summary>
    ''' Sixteen numeric layer scales parsed from the "hs" line; the layer group picks one of them.
    ''' </summary>
    Dim iLyrNm(15) As Double
    ''' <summary>
    ''' Splits the line into 16 space-separated fields after its prefix. It finds the first space at
    ''' or after index 2, then the next 15 spaces, and takes the text between each pair of spaces;
    ''' the last field runs to the end of the line. The line needs at least 16 spaces after the
    ''' prefix.
    ''' </summary>
    Public Function LayerSep(sLayerScale As String) As String()
        '4) 各レイヤー名のスタート位置とエンドを把握
        Dim iLyrStEn(15) As Integer
        Dim sLyrNm(15) As String
        Dim i As Integer
        i = 0
        iLyrStEn(0) = sLayerScale.IndexOf(" ", 2)
        i = 1
        Do
            iLyrStEn(i) = sLayerScale.IndexOf(" ", iLyrStEn(i - 1) + 1)
            i = i + 1
        Loop Until i > 15
        '5) 各レイヤー名っぽい部分（先頭はPoint）をそれぞれ取得
        i = 0
        For i = 0 To 14
            sLyrNm(i) = sLayerScale.Substring(iLyrStEn(i) + 1, iLyrStEn(i + 1) - iLyrStEn(i) - 1)
        Next i
        i = 15
        ' This substring starts on the space itself, so the last field keeps a leading space; Val
        ' skips it later.
        sLyrNm(i) = sLayerScale.Substring(iLyrStEn(i))

        Return sLyrNm
    End Function
    ''' <summary>
    ''' Ten width, height and D strings, read from the "hcw", "hch" and "hcd" lines; slot n-1
    ''' belongs to text type n.
    ''' </summary>
    Dim sCW(9) As String
    Dim sCH(9) As String
    Dim sCD(9) As String
    Dim iCngScale As Double
    Public Sub TextIn()
        Dim i As Integer, j As Integer, k As Integer
        Dim ln As Integer
        Dim line As String
        Dim midLen(9) As Integer
        Dim iStartX As Integer, iStartY As Integer
        Dim sLengthX As String, sLengthY As String

        'TextReadを呼び出して後にここを起動する
        '
        '1) 補助線情報を読み込む
        '2) 地番位置情報を読み込む

        '1) 補助線情報を読み込む
        'すべてのテキストデータをセットする
        sArrayJ = System.IO.File.ReadAllLines(sFilePathJ, System.Text.Encoding.Default)
        ln = UBound(sArrayJ)
        'LayerG/LayerYとLineTypeをセットする
        For i = 0 To ln
            line = sArrayJ(i)
            ' Only the last character of each setting line is kept, and a later line with the same
            ' prefix overwrites an earlier one.
            If Left(line, 2) = "lg" Then
                sLayerG = Right(line, 1)
            End If
            If Left(line, 2) = "ly" Then
                sLayerY = Right(line, 1)
            End If
            If Left(line, 2) = "lc" Then
                iLnType = Right(line, 1)
            End If
            If Left(line, 2) = "cn" Then
                iTxtType = Right(line, 1)
            End If
        Next i
        ' A text type of 0 is mapped to 10, the last of the ten slots.
        If iTxtType = 0 Then
            iTxtType = 10
        End If
        'LayerScaleの読み込みと縮尺決定のための情報を取得する
        Dim sLayerScale As String = "hs 100 100 100 100 100 100 100 100 100 100 100 100 100 100 100 1"
        For i = 0 To ln
            line = sArrayJ(i)
            If Left(line, 2) = "hs" Then
                sLayerScale = line
            End If
        Next i
        i = 0
        Dim sLyrNm() As String
        sLyrNm = LayerSep(sLayerScale)
        For Each sL As String In sLyrNm
            iLyrNm(i) = Val(sL)
            i = i + 1
        Next
        '2) 地番位置情報を読み込む
        'iScaleを取得する
        If sLayerG = "a" Or sLayerG = "A" Then
            k = 10
        ElseIf sLayerG = "b" Or sLayerG = "B" Then
            k = 11
        ElseIf sLayerG = "c" Or sLayerG = "C" Then
            k = 12
        ElseIf sLayerG = "d" Or sLayerG = "D" Then
            k = 13
        ElseIf sLayerG = "e" Or sLayerG = "E" Then
            k = 14
        ElseIf sLayerG = "f" Or sLayerG = "F" Then
            k = 15
        Else
            k = Val(sLayerG)
        End If
        iScale = 1 / iLyrNm(k)
        For i = 0 To ln
            line = sArrayJ(i)
            ' Same splitting as LayerSep, but into ten fields, with the search starting at 3 to
            ' skip the three-letter prefix.
            If Left(line, 3) = "hcw" Then
                j = 0
                midLen(0) = line.IndexOf(" ", 3)
                j = 1
                Do
                    midLen(j) = line.IndexOf(" ", midLen(j - 1) + 1)
                    j = j + 1
                Loop Until j > 9
                j = 0
                For j = 1 To 9
                    sCW(j - 1) = line.Substring(midLen(j - 1) + 1, midLen(j) - midLen(j - 1) - 1)
                Next j
                j = 10
                sCW(9) = line.Substring(midLen(j - 1))
            End If
            If Left(line, 3) = "hch" Then
                j = 0
                midLen(0) = line.IndexOf(" ", 3)
                j = 1
                Do
                    midLen(j) = line.IndexOf(" ", midLen(j - 1) + 1)
                    j = j + 1
                Loop Until j > 9
                j = 0
                For j = 1 To 9
                    sCH(j - 1) = line.Substring(midLen(j - 1) + 1, midLen(j) - midLen(j - 1) - 1)
                Next j
                j = 10
                sCH(9) = line.Substring(midLen(j - 1))
            End If
            If Left(line, 3) = "hcd" Then
                j = 0
                midLen(0) = line.IndexOf(" ", 3)
                j = 1
                Do
                    midLen(j) = line.IndexOf(" ", midLen(j - 1) + 1)
                    j = j + 1
                Loop Until j > 9
                j = 0
                For j = 1 To 9
                    sCD(j - 1) = line.Substring(midLen(j - 1) + 1, midLen(j) - midLen(j - 1) - 1)
                Next j
                j = 10
                sCD(9) = line.Substring(midLen(j - 1))
            End If
        Next i
        'hchs 0.2754335 0.2159279 0.2754335 0.2754335 0.2754335 0.2754335 0.2754335 0.2754335 0.2754335 0.2754335
        'Point Element のポイント数を読み込んでjに代入
        j = 0
        For i = 0 To ln
            line = sArrayJ(i)
            If Left(line, 2) = "hp" Then
                j = j + 1
            End If
        Next i
        ' j becomes the highest index, which is the point count minus one, so stLine gets one
        ' segment per point.
        j = j - 1
        '2) データ読み込み
        ReDim stLine(j)
        k = 0
        ' k is the index of the first "hp1" line. The points are read from the j+1 consecutive
        ' lines that start there, and k stays 0 if no such line exists.
        For i = 0 To ln
            line = sArrayJ(i)
            If Left(line, 3) = "hp1" Then
                k = i
                Exit For
            End If
        Next i
        ' j is -1, 0 or 1 for zero, one or two points; any of these ends the application, so at
        ' least three points are needed.
        If j = -1 Then
            MessageBox.Show("ポイントが読み込まれていません。" & vbCrLf & "作業を終了します。", "通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            Exit Sub
        End If
        If j = 0 Then
            MessageBox.Show("ポイント数が足りません。" & vbCrLf & "作業を終了します。", "通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            Exit Sub
        End If
        If j = 1 Then
            MessageBox.Show("ポイントは３点以上入力して下さい。" & vbCrLf & "作業を終了します。", "通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            Exit Sub
        End If
        For i = 0 To j
            line = sArrayJ(k + i)
            ' X runs from just after the last triple space up to the last single space, and Y from
            ' that space to the end. For "hp1   12.5 30.0", X = "12.5" and Y = " 30.0".
            iStartX = InStrRev(line, "   ") + 3
            iStartY = InStrRev(line, " ")
            sLengthX = Mid(line, iStartX, iStartY - iStartX)
            sLengthY = Mid(line, iStartY)
            ' The first point starts segment 0 and ends the last segment j, which closes the ring;
            ' each later point ends segment i-1 and starts segment i. Three points give segments
            ' 0→1, 1→2 and 2→0.
            If i = 0 Then
                stLine(0).StPoint.ptX = Val(sLengthX)
                stLine(0).StPoint.ptY = Val(sLengthY)
                stLine(j).EnPoint.ptX = Val(sLengthX)
                stLine(j).EnPoint.ptY = Val(sLengthY)
            Else
                stLine(i - 1).EnPoint.ptX = Val(sLengthX)
                stLine(i - 1).EnPoint.ptY = Val(sLengthY)
                stLine(i).StPoint.ptX = Val(sLengthX)
                stLine(i).StPoint.ptY = Val(sLengthY)

            End If
        Next i

    End Sub
    ''' <summary>
    ''' A nonzero iCngTxtType overrides iTxtType, and type n reads slot n-1; a type of 0 falls back
    ''' to slot 0. For example, iTxtType 10 reads sCW(9).
    ''' </summary>
    Public Sub TextOprtn()
        If iCngTxtType = 0 Then
            If iTxtType = 0 Then
                siTxtTypeW = sCW(0)
            Else
                siTxtTypeW = sCW(iTxtType - 1)
            End If
        Else
            siTxtTypeW = sCW(iCngTxtType - 1)
        End If
        ' Same choice of type as for the width, applied to the heights.
        If iCngTxtType = 0 Then
            If iTxtType = 0 Then
                siTxtTypeH = sCH(0)
            Else
                siTxtTypeH = sCH(iTxtType - 1)
            End If
        Else
            siTxtTypeH = sCH(iCngTxtType - 1)
        End If
        ' Same choice again, applied to the D values.
        If iCngTxtType = 0 Then
            If iTxtType = 0 Then
                siTxtTypeD = sCD(0)
            Else
                siTxtTypeD = sCD(iTxtType - 1)
            End If
        Else
            siTxtTypeD = sCD(iCngTxtType - 1)
        End If
    End Sub

End Class
