''' <summary>
''' Draws every segment of Hairetsu.stLine, scaled and centred to fit MyPictureBox, onto a new
''' bitmap, and marks each segment's start point with its number inside a red ellipse.
''' </summary>
Public Class PictureBoxDraw
    Public Property MyPictureBox As PictureBox
    '文字写込み済み確認用 0:未 1:済
    Public Strflg() As Integer

    ''' <summary>
    ''' 線を描画
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LineWrite()

        Dim i As Integer, stX As Double, stY As Double, enX As Double, enY As Double
        Dim minx As Single, miny As Single, maxx As Single, maxy As Single
        Dim X0 As Single, Y0 As Single, Width As Single, Height As Single
        Dim stlnX As Single, stlnY As Single, enlnX As Single, enlnY As Single
        Dim w As Single, h As Single, dlt As Single
        Dim ochix As Single, ochiy As Single
        Dim bmpTemp As Bitmap
        Dim g As Graphics
        Dim String1 As String

        ' Half the box size, so that the centre of the drawing can be placed at the centre of the
        ' box.
        Dim Picw As Single = CSng(MyPictureBox.Width / 2.0)
        Dim Pich As Single = CSng(MyPictureBox.Height / 2.0)

        '最大、最小を求める
        bmpTemp = New Bitmap(MyPictureBox.Width, MyPictureBox.Height)
        ' Drawing goes to an off-screen bitmap, which appears only when it is assigned to the box
        ' at the end.
        g = Graphics.FromImage(bmpTemp)

        ' Extreme start values, so that the first endpoints normally replace them.
        maxx = -1000000!  'X軸最大値
        maxy = -1000000!  'Y軸最大値
        minx = 1000000!   'X軸最小値
        miny = 1000000!   'Y軸最小値

        ' First pass: collect the bounding box of both endpoints of each segment.
        For i = 0 To UBound(Hairetsu.stLine)

            stX = Hairetsu.stLine(i).StPoint.ptX
            ' Y is negated because screen Y grows downward, so drawings keep their upward
            ' orientation.
            stY = Hairetsu.stLine(i).StPoint.ptY * -1
            enX = Hairetsu.stLine(i).EnPoint.ptX
            enY = Hairetsu.stLine(i).EnPoint.ptY * -1

            stlnX = CSng(stX)
            stlnY = CSng(stY)
            enlnX = CSng(enX)
            enlnY = CSng(enY)

            If maxx < stlnX Then maxx = stlnX
            If maxx < enlnX Then maxx = enlnX
            If minx > stlnX Then minx = stlnX
            If minx > enlnX Then minx = enlnX

            If maxy < stlnY Then maxy = stlnY
            If maxy < enlnY Then maxy = enlnY
            If miny > stlnY Then miny = stlnY
            If miny > enlnY Then miny = enlnY

        Next

        '拡大率を求める
        ochix = (maxx + minx) / 2
        ' Centre of the bounding box, which later maps to the centre of the box.
        ochiy = (maxy + miny) / 2
        w = maxx - minx
        h = maxy - miny

        ' Drawing units per pixel that each axis needs in order to fit; the larger one is kept so
        ' that both axes fit.
        Width = w / (Picw * 2)
        Height = h / (Pich * 2)

        If Width > Height Then
            dlt = Width
        Else
            dlt = Height

        End If
        ' Adds a 20% margin, then rounds up to the next fixed step. For example, w=12000 in a
        ' 400-pixel box gives 30, times 1.2 is 36, which becomes 40. Values of 1000 or more stay
        ' unrounded.
        dlt = dlt * 1.2
        '20221117ここから修正　拡大率を変更するため
        If dlt < 30 Then
            dlt = 30
        ElseIf dlt < 40 Then
            dlt = 40
        ElseIf dlt < 50 Then
            dlt = 50
        ElseIf dlt < 75 Then
            dlt = 75
        ElseIf dlt < 100 Then
            dlt = 100
        ElseIf dlt < 150 Then
            dlt = 150
        ElseIf dlt < 200 Then
            dlt = 200
        ElseIf dlt < 300 Then
            dlt = 300
        ElseIf dlt < 400 Then
            dlt = 400
        ElseIf dlt < 500 Then
            dlt = 500
        ElseIf dlt < 600 Then
            dlt = 600
        ElseIf dlt < 700 Then
            dlt = 700
        ElseIf dlt < 800 Then
            dlt = 800
        ElseIf dlt < 1000 Then
            dlt = 1000
        End If
        '20221117ここまで

        X0 = ochix / dlt - Picw
        Y0 = ochiy / dlt - Pich

        'ペンを生成
        Dim pen As New Pen(Color.Blue, 1)
        Dim pen2 As New Pen(Color.Red, 1)
        Dim fnt As Font                  'フォント
        Dim fnt2 As Font                  'フォント
        fnt = New Font("ＭＳ Ｐゴシック", 12)
        fnt2 = New Font("ＭＳ Ｐゴシック", 10)

        For i = 0 To UBound(Hairetsu.stLine)

            stX = Hairetsu.stLine(i).StPoint.ptX
            stY = Hairetsu.stLine(i).StPoint.ptY * -1
            enX = Hairetsu.stLine(i).EnPoint.ptX
            enY = Hairetsu.stLine(i).EnPoint.ptY * -1

            stlnX = CSng(stX)
            stlnY = CSng(stY)
            enlnX = CSng(enX)
            enlnY = CSng(enY)

            ' Second pass: each endpoint is scaled by dlt and shifted by the offset.
            stlnX = stlnX / dlt - X0
            stlnY = stlnY / dlt - Y0
            enlnX = enlnX / dlt - X0
            enlnY = enlnY / dlt - Y0

            ' Label is one-based and at least two digits, so i=0 gives "01".
            String1 = Format(i + 1, "00")

            'PictureBox上に描画
            g.DrawLine(pen, stlnX, stlnY, enlnX, enlnY)
            '20221117ここから修正　文字・○の太さと大きさを変えるため
            If dlt > 150 Then
                ' At coarse scales (dlt over 150), the label uses the 10-point font and a smaller
                ' ellipse, offset up and to the right of the start point.
                g.DrawString(String1, fnt2, Brushes.Black, stlnX + 5, stlnY - 12)     '太さと大きさ
                g.DrawEllipse(pen2, stlnX + 5 - 3, stlnY - 12 - 3, 23, 17)
            Else
                g.DrawString(String1, fnt, Brushes.Black, stlnX + 7, stlnY - 17)     '太さと大きさ
                g.DrawEllipse(pen2, stlnX + 7 - 4, stlnY - 17 - 3, 28, 21)
            End If

        Next

        ' The Graphics, pens and fonts are disposed here; the bitmap becomes the picture's image,
        ' and the image it replaces is disposed.
        g.Dispose()
        pen.Dispose() : pen2.Dispose() : fnt.Dispose() : fnt2.Dispose()

        ' The previous image is disposed before being replaced; the new bitmap is not disposed
        ' because the box now holds it.
        If MyPictureBox.Image IsNot Nothing Then MyPictureBox.Image.Dispose()
        MyPictureBox.Image = bmpTemp
    End Sub

End Class
