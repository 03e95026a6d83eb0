' A form that lists line segments, takes one or two heights for each and draws the segments in
' PictureBox1. The segments live in the shared stLine array, which a caller fills with
' LineBoundary and then DnLine. On load, unless ACADflg is True, a trial and license check runs
' against the first line of sFilePathL, and MyTextWork.TextIn runs. Heights from Button1 go into
' Hght1 and Hght2 at the selected row's index. NumList holds the row text that the list box is
' rebuilt from.
Imports System.IO
Imports System.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private _ACADflg As Boolean
    Private _ACAD_DataPath As String
    ''' <summary>
    ''' Used by LineBoundary as the upper bound of stLine, so the array gets LineNum + 1 entries.
    ''' </summary>
    Private _LineNum As Integer
    Public MyTextWork As New TextWork
    Public NewPictureBoxDraw As New PictureBoxDraw
    ''' <summary>
    ''' One display string per stLine index. ListBox1 is always refilled from this array, so edits
    ''' to a row must go here, not into the list box.
    ''' </summary>
    Private NumList() As String
    ''' <summary>
    ''' The row index is appended on every successful entry, so a row entered twice appears twice.
    ''' </summary>
    Private OldList As New List(Of Integer)
    Private frmDialog3 As New Form3
    Private frmDialog4 As New Form4
    Private frmDialog5 As New Form5
    Private frmDialog6 As New Form6
    Private frmDialog7 As New Form7
    Private frmDialog8 As New Form8
    Private frmDialog10 As New Form10
    Private frmDialog11 As New Form11

    Private components As System.ComponentModel.IContainer
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' ACADを使用する場合「True」
    ''' </summary>
    Public Property ACADflg As Boolean
        Get
            Return _ACADflg
        End Get
        Set(value As Boolean)
            _ACADflg = value
        End Set
    End Property

    ''' <summary>
    ''' ACADデータのパス
    ''' </summary>
    Public Property ACAD_DataPath() As String
        Get
            Return _ACAD_DataPath
        End Get
        Set(ByVal Value As String)
            _ACAD_DataPath = Value
        End Set
    End Property
    ''' <summary>
    ''' 線分数
    ''' </summary>
    Public Property LineNum As Integer
        Get
            Return _LineNum
        End Get
        Set(value As Integer)
            _LineNum = value
        End Set
    End Property

    ''' <summary>
    ''' ACAD_DataPath should be set before this call; if it is not, both paths start at "\Things".
    ''' </summary>
    Public Sub DnACADPath()
        'ACADパスを保存
        sFilePathD = ACAD_DataPath & "\Things\Keisoku\DATA7.ini"
        sFilePathD2 = ACAD_DataPath & "\Things\Keisoku\DATA8.ini"      '最後に選択した立面線のパスを保存
    End Sub

    ''' <summary>
    ''' ReDim without Preserve throws away earlier segments. For example, LineNum = 3 gives indexes
    ''' 0 to 3. Call this before any DnLine.
    ''' </summary>
    Public Sub LineBoundary()
        '線分の境界ボックス線分を作成
        ReDim stLine(LineNum)
    End Sub
    ''' <summary>
    ''' Writes into an existing element, so i must be between 0 and LineNum as sized by
    ''' LineBoundary.
    ''' </summary>
    Public Sub DnLine(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, i As Integer)

        stLine(i).StPoint.ptX = X1
        stLine(i).StPoint.ptY = Y1
        stLine(i).EnPoint.ptX = X2
        stLine(i).EnPoint.ptY = Y2

    End Sub

    ''' <summary>
    ''' When ACADflg is True the license check and TextIn are skipped. stLine must then already hold
    ''' at least one segment, because its upper bound sizes every array below.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        '始めにライセンスチェック
        Dim i As Integer
        Dim a As Integer
        Dim b As Integer
        Dim c As Integer
        Dim Buf As String
        Dim Key As String
        Dim vDate(2) As String
        If ACADflg = False Then
            Key = "LICENSE_KEY_PLACEHOLDER"
            Buf = "TRIAL_CODE_PLACEHOLDER"
            'sFilePathL～sFilePathL2は着工年月日と設回転日を記録
            sArrayL = File.ReadAllLines(sFilePathL, System.Text.Encoding.Default)
            ' Only the first line of the file is kept. A stored key there lets the license check
            ' pass at once.
            ReDim Preserve sArrayL(0)
            a = 0
            If sArrayL(0) = Key Then
                a = 1
            Else

                Dim nDate As Date
                Dim ErrDay As Single = 14
                Dim vInputDate() As String
                '読み込んだ文字列をチェックする

                '読み込んだ文字列をライセンスキーとチェックする
                c = 0
                ' The returned parts are copied in order into year, month and day, which is the
                ' order New DateTime uses below.
                vInputDate = IntputDate()
                For Each st As String In vInputDate
                    vDate(c) = st
                    c += 1
                Next

                ' Any zero part forces i past ErrDay, so the expiry dialog opens. All three parts
                ' equal to 1 counts as zero days used and shows the usage hint instead.
                If vDate(0) = 0 Or vDate(1) = 0 Or vDate(2) = 0 Then
                    i = 1000
                ElseIf vDate(0) = 1 And vDate(1) = 1 And vDate(2) = 1 Then
                    i = 0
                    MessageBox.Show("ポイントリストから番号を選択し「高さ①」に高さを入力します。" & vbCrLf _
                                       & "高さが２以上ある場合は「高さ①」と「高さ②」に入力します。", "操作方法")
                Else
                    nDate = New DateTime(vDate(0), vDate(1), vDate(2))
                    ' Elapsed whole days since the recorded date. For example, a date 20 days
                    ' before today gives i = 20, which is over 14 and triggers the dialog.
                    i = (Today - nDate).TotalDays
                End If


                If i > ErrDay Then
                    '使用経過が設定の期間を超えている場合
                    frmDialog6.ShowDialog()
                    If frmDialog6.JdgFlg = 1 Then
                        '終了
                        Purge()
                        Me.Close()
                        Exit Sub
                    End If
                    If frmDialog6.JdgFlg = 2 Then
                        frmDialog7.ShowDialog()
                        'ライセンス入力画面
                        If frmDialog7.JdgFlg = 1 Then
                            a = 0
                            '入力した文字列がキーの時
                            'sFilePathL～sFilePathL2は着工年月日と設回転日を記録

                            If frmDialog7.TextBox1.Text = Key Then
                                MessageBox.Show("ライセンスが登録されました。", "認証完了")
                                a = 1
                                ReDim sArrayL(0)
                                sArrayL(0) = Key
                                File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)
                            Else
                                ' Matching Buf runs OutputDate and admits this run without storing
                                ' the key.
                                If frmDialog7.TextBox1.Text = Buf Then
                                    OutputDate()
                                    a = 1
                                Else
' Repeats entry with a warning. Each wrong entry overwrites the stored first line with an empty
' string. The loop ends only on a match or when Form7 returns JdgFlg 0, in which case a stays 0
' and the form closes.
ErrLoop:
                                    frmDialog7.Label4.Text = "ライセンスキーが異なります。"
                                    frmDialog7.TextBox1.Text = ""
                                    frmDialog7.Label4.BackColor = Color.Yellow
                                    frmDialog7.ShowDialog()
                                    If frmDialog7.TextBox1.Text = Key Then
                                        MessageBox.Show("ライセンスが登録されました。", "認証完了")
                                        ReDim sArrayL(0)
                                        sArrayL(0) = frmDialog7.TextBox1.Text
                                        File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)
                                        a = 1
                                    Else
                                        If frmDialog7.TextBox1.Text = Buf Then
                                            OutputDate()
                                            a = 1
                                        Else
                                            ReDim sArrayL(0)
                                            sArrayL(0) = ""
                                            File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)
                                            If frmDialog7.JdgFlg = 0 Then
                                            Else
                                                GoTo ErrLoop
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Else
                        Purge()
                        Me.Close()
                        Exit Sub
                    End If
                    ' Reached with a = 0 when entry was cancelled or Form7 did not return JdgFlg
                    ' 1.
                    If a = 0 Then
                        Purge()
                        Me.Close()
                        Exit Sub
                    End If
                Else
                    ' Still inside the allowed period: OutputDate runs and loading continues.
                    OutputDate()
                End If

            End If
            MyTextWork.TextIn()
        End If

        'パラメータ設定
        b = UBound(stLine)

        ' All three arrays share stLine's upper bound, so a list index maps straight to a segment.
        ' Heights are reset on every load.
        ReDim NumList(b)
        ReDim Hght1(b)
        ReDim Hght2(b)

        'ListBoxにリストを追加
        ListBox1.Items.Clear()

        ' Row labels are one-based and padded to two digits: index 0 shows " No.01", and index 99
        ' shows " No.100".
        For a = 0 To b
            'リストボックスに線分のNo.を表示
            NumList(a) = " No." & Format((a + 1), "00")

        Next
        For Each Str As String In NumList
            ListBox1.Items.Add(Str)
        Next
        'PictureBox1に線分を描画

        NewPictureBoxDraw.MyPictureBox = Me.PictureBox1

        b = UBound(stLine)
        ' One flag per segment is sized before drawing. MyPictureBox must be assigned before
        ' LineWrite.
        ReDim NewPictureBoxDraw.Strflg(b)
        NewPictureBoxDraw.LineWrite()

        'リストの項目を選択
        ListBox1.SetSelected(0, True)
        Me.ActiveControl = TextBox1

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        'トップへ
        Form2.ShowDialog()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim No As String
        Dim i As Integer
        '高さ入力
        If ListBox1.SelectedItem = Nothing Then
            MessageBox.Show("リストを選択して下さい。", "注意")
            Exit Sub
        End If
        If TextBox1.Text = "" Then
            MessageBox.Show("高さ①を入力して下さい。", "注意")
            Me.ActiveControl = TextBox1
            Exit Sub
        End If
        ' Val turns non-numeric text into 0, so only values over 999 are rejected. For example,
        ' 999.5 is refused, while text such as "abc" passes as 0.
        If ListBox1.SelectedItem <> Nothing And (Val(TextBox1.Text) > 999 Or Val(TextBox2.Text) > 999) Then
            MessageBox.Show("1000以上は入力できません。" & vbCrLf & "（ｍ単位で入力して下さい。）", "注意")
            Me.ActiveControl = TextBox1
            Exit Sub
        End If

        ' With two heights the row shows both and TextBox2 is cleared. TextBox1 keeps its value
        ' and carries it to the next row.
        If ListBox1.SelectedItem <> Nothing And TextBox1.Text <> "" And TextBox2.Text <> "" Then
            'アクティブインデックス選択
            i = ListBox1.SelectedIndex
            'No.の読み込み
            No = Format((i + 1), "00")

            Hght1(i) = Val(TextBox1.Text)
            Hght2(i) = Val(TextBox2.Text)

            '選択行挿入
            NumList(i) = No & " : ① " & Format(Hght1(i), "0.000") & "  ② " & Format(Hght2(i), "0.000")

            TextBox2.Text = ""
            OldList.Add(i)
        ElseIf ListBox1.SelectedItem <> Nothing And TextBox1.Text <> "" Then
            'アクティブインデックス選択
            i = ListBox1.SelectedIndex
            'No.の読み込み
            No = Format((i + 1), "00")

            Hght1(i) = Val(TextBox1.Text)
            ' A single height is stored in both arrays, so Hght2 is never left at an earlier
            ' value. For example, "12.3" on row index 4 becomes "05 : ① 12.300".
            Hght2(i) = Val(TextBox1.Text)

            '選択行挿入
            NumList(i) = No & " : ① " & Format(Hght1(i), "0.000")
            OldList.Add(i)
        End If

        ' Clearing the items drops the selection, so it has to be set again below.
        ListBox1.Items.Clear()
        For Each Str As String In NumList
            ListBox1.Items.Add(Str)
        Next


        'リストの項目を選択
        If i <> UBound(NumList) Then
            ListBox1.SelectedIndex = i + 1
        End If
        Me.ActiveControl = TextBox1
    End Sub

End Class
