''' <summary>
''' グローバル変数群
''' </summary>
Public Module Hairetsu

    ''' <summary>
    ''' データを取り込むためのtxtのファイルパス
    ''' </summary>
    ''' <remarks>
    ''' ファイルPathを保持する変数
    ''' </remarks>
    Public sFilePathJ As String = System.IO.Directory.GetCurrentDirectory() + "\jwc_temp.txt"

    ''' <summary>
    ''' データを取り込むためのiniのPath(DATA.ini)
    ''' </summary>
    ''' <remarks>
    ''' ファイルPathを保持する変数
    ''' </remarks>
    Public sFilePathD As String = System.IO.Directory.GetCurrentDirectory() + "\DATA.ini"

    ''' <remarks>
    ''' ファイルPathを保持する変数
    ''' </remarks>
    Public sFilePathD2 As String = System.IO.Directory.GetCurrentDirectory() + "\DATA2.ini"

    ''' <remarks>
    ''' ファイルPathを保持する変数
    ''' </remarks>
    Public sFilePathI As String = System.IO.Directory.GetCurrentDirectory() + "\Initialize.ini"

    ''' <remarks>
    ''' ファイルPathを保持する変数
    ''' </remarks>
    Public sFilePathF As String = System.IO.Directory.GetCurrentDirectory() + "\Frequency.ini"

    ''' <remarks>
    ''' ファイルPathを保持する変数
    ''' </remarks>
    Public sFilePathL As String = System.IO.Directory.GetCurrentDirectory() + "\LicenseKey.ini"

    ''' <summary>
    ''' 配列群
    ''' </summary>
    Public sArrayL() As String

    ''' <summary>
    ''' Like sArrayL, these arrays are declared without bounds, so each stays Nothing until some
    ''' code assigns or ReDims it; reading Length or indexing before then throws a
    ''' NullReferenceException.
    ''' </summary>
    Public sArrayF() As String
    Public sArrayI() As String
    Public sArrayD() As String
    Public sArrayD2() As String
    Public sArrayJ() As String

    '''<summary>構造体「台形データ」の配列</summary>
    Public stTrape() As Trape
    '''<summary>構造体「台形データ」の配列</summary>
    Public stTrape1() As Trape
    '''<summary>構造体「台形データ」の配列</summary>
    Public stTrape2() As Trape
    '''<summary>構造体「台形データ」の配列</summary>
    Public stTrape3() As Trape
    '''<summary>構造体「台形データ」の配列</summary>
    Public stTrape4() As Trape
    '''<summary>構造体「台形データ」の配列</summary>
    Public stTrapeTmp() As Trape

    '''<summary>???.jwc のファイル名</summary>
    Public filename As String

    ''' <summary>
    ''' 線分(構造体)
    ''' </summary>
    Structure Line
        ''' <summary>
        ''' Point here resolves to the module's own Point structure, not System.Drawing.Point, so
        ''' both ends hold Double coordinates.
        ''' </summary>
        Dim StPoint As Point ' (X,Y)
        ''' <summary>
        ''' A default Line has both end points at (0, 0), because structure fields start zeroed.
        ''' </summary>
        Dim EnPoint As Point ' (X,Y)

    End Structure

    ''' <summary>Line構造体の配列</summary>
    Public stLine() As Line
    ''' <summary>Line構造体の配列</summary>
    Public stLine1() As Line
    ''' <summary>Line構造体の配列</summary>
    Public stLine2() As Line
    ''' <summary>Line構造体の配列</summary>
    Public stLine3() As Line
    ''' <summary>Line構造体の配列</summary>
    Public stLine4() As Line
    ''' <summary>Line構造体の配列</summary>
    Public stLineTmp() As Line

    ''' <summary>
    ''' 座標(構造体)
    ''' </summary>
    Structure Point
        ''' <summary>
        ''' The coordinates are Doubles, so fractional positions are kept exactly as assigned, with
        ''' no rounding to whole units.
        ''' </summary>
        Dim ptX As Double
        Dim ptY As Double
    End Structure

    ''' <summary>Point構造体の配列</summary>
    Public stPolyline() As Point
    ''' <summary>Point構造体の配列</summary>
    Public stPolyline1() As Point
    ''' <summary>Point構造体の配列</summary>
    Public stPolyline2() As Point
    ''' <summary>Point構造体の配列</summary>
    Public stPolyline3() As Point
    ''' <summary>Point構造体の配列</summary>
    Public stPolyline4() As Point

    ''' <summary>
    ''' These layer strings start as Nothing, not as an empty string, until something assigns them.
    ''' </summary>
    Public sLayerG As String
    Public sLayerY As String
    Public sCngLayerG As String
    Public sCngLayerY As String
    ''' <summary>
    ''' Hght1 and Hght2 are unsized, so they are Nothing until allocated, like the other array
    ''' fields.
    ''' </summary>
    Public Hght1() As Double
    Public Hght2() As Double

    ''' <summary>
    ''' These type codes are plain Integers that start at 0, and nothing in this module limits their
    ''' range.
    ''' </summary>
    Public iLnType As Integer
    Public iCngLnType As Integer
    Public iTxtType As Integer
    Public iCngTxtType As Integer

    ''' <summary>
    ''' The text type sizes are Singles, so they carry less precision than the Double coordinates
    ''' used elsewhere.
    ''' </summary>
    Public siTxtTypeH As Single
    Public siTxtTypeW As Single
    Public siTxtTypeD As Single

    '''<summary>構造体「見出し」の配列</summary>
    Public stMidashi() As Midashi
    '''<summary>構造体「見出し」の配列</summary>
    Public stMidashi1() As Midashi
    '''<summary>構造体「見出し」の配列</summary>
    Public stMidashi2() As Midashi
    '''<summary>構造体「見出し」の配列</summary>
    Public stMidashi3() As Midashi
    ''' <summary>
    ''' MBox is a structure, so assigning stMBox to stMBox2 copies its Point fields but leaves both
    ''' sharing the same Box and Sikir arrays.
    ''' </summary>
    Public stMBox As MBox
    Public stMBox2 As MBox

    '''<summary>構造体「投影図」の配列</summary>
    Public stTouei() As Touei
    '''<summary>構造体「投影図」の配列</summary>
    Public stTouei1() As Touei
    '''<summary>構造体「投影図」の配列</summary>
    Public stTouei2() As Touei
    '''<summary>構造体「投影図」の配列</summary>
    Public stTouei3() As Touei

    '''<summary>図面の縮尺</summary>
    Public iScale As Double

    '''<summary>構造体「表」</summary>
    Public stTable As Table
    ''' <summary>
    ''' Table is a structure, so these three copies follow the same rule: their Point and Line
    ''' arrays are shared on assignment, not duplicated.
    ''' </summary>
    Public stTable1 As Table
    Public stTable2 As Table
    Public stTable3 As Table

    '最後にのぞく合計
    Public dTotalSum As Double
    ''' <summary>
    ''' These running values start at 0.0 and keep any earlier result until code sets them again.
    ''' </summary>
    Public dTotalLng As Double
    Public dAverage As Double

    ''' <summary>
    ''' The groups with suffixes 1, 2 and 3 repeat the unsuffixed totals, one set for each input
    ''' direction named in the comments on the sEach arrays below.
    ''' </summary>
    Public dTotalSum1 As Double
    Public dTotalLng1 As Double
    Public dAverage1 As Double

    Public dTotalSum2 As Double
    Public dTotalLng2 As Double
    Public dAverage2 As Double

    Public dTotalSum3 As Double
    Public dTotalLng3 As Double
    Public dAverage3 As Double

    '''<summary>右列の数値（文字列）</summary>
    Public sEachRng() As String
    '''<summary>左列の数値（文字列）</summary>
    Public sEachLngth() As String
    '''<summary>左列の数値（文字列）</summary>
    Public sEachCal1() As String
    '''<summary>左列の˄への入力値</summary>
    Public sEachCal2() As String
    '''<summary>左列の数値（文字列）</summary>
    Public sEachSum() As String


    '左端から入力された値の配列                  .12/06
    Public sEachRng1() As String
    ''' <summary>
    ''' Every one of these per-direction string arrays is unsized, so it is Nothing until filled.
    ''' </summary>
    Public sEachLngth1() As String
    Public sEachCal1_1() As String
    Public sEachCal1_2() As String
    Public sEachSum1() As String

    '右端から入力された値の配列                  .12/06
    Public sEachRng2() As String
    Public sEachLngth2() As String
    Public sEachCal2_1() As String
    Public sEachCal2_2() As String
    Public sEachSum2() As String

    '下から入力された値の配列                  .12/06
    Public sEachRng3() As String
    Public sEachLngth3() As String
    Public sEachCal3_1() As String
    Public sEachCal3_2() As String
    Public sEachSum3() As String

    ''' <summary>
    ''' These summary strings start as Nothing, so code that concatenates or parses them before
    ''' assignment must allow for that.
    ''' </summary>
    Public sTotalSum As String
    Public sTotalLng As String
    Public sLastCal As String
    Public sAverage As String
    Public sAvrGL As String

    ''' <summary>
    ''' The suffixed sets mirror the unsuffixed summary strings, one set for each direction.
    ''' </summary>
    Public sTotalSum1 As String
    Public sTotalLng1 As String
    Public sLastCal1 As String
    Public sAverage1 As String
    Public sAvrGL1 As String

    Public sTotalSum2 As String
    Public sTotalLng2 As String
    Public sLastCal2 As String
    Public sAverage2 As String
    Public sAvrGL2 As String

    Public sTotalSum3 As String
    Public sTotalLng3 As String
    Public sLastCal3 As String
    Public sAverage3 As String
    Public sAvrGL3 As String

    '''<summary>距離で一番長いやーつ</summary>
    Public dMaxLng As Double

    '''<summary>設定の「算定表」チェック状態を保持</summary>
    Public TblFlag() As Integer
    ''' <summary>
    ''' The suffixed flag arrays parallel TblFlag, and each stays Nothing until allocated.
    ''' </summary>
    Public TblFlag1() As Integer
    Public TblFlag2() As Integer
    Public TblFlag3() As Integer

    '''<summary>設定の「高さ入力」選択を保持</summary>
    Public HghtScale As Integer

    '''<summary>色の変更</summary>
    Public iColor As Integer
    ''' <summary>
    ''' sTextH is a Single; iBldNum starts at 0 and bJbnMode starts as False.
    ''' </summary>
    Public sTextH As Single
    Public iBldNum As Integer
    Public bJbnMode As Boolean

    ''' <summary>
    ''' iLblSet is declared as an Integer, not as LEBEL_SET, so it can hold any value; its starting
    ''' 0 matches no member of LEBEL_SET, whose members begin at 1.
    ''' </summary>
    Public iLblSet As Integer
    ''' <summary>
    ''' dAnyLbl is a Single, holding less precision than the Double heights.
    ''' </summary>
    Public dAnyLbl As Single
    ''' <summary>
    ''' Members are numbered 1 to 3, so a zeroed value does not map to any of them.
    ''' </summary>
    Public Enum LEBEL_SET
        MIMLBL = 1  '上から計算する
        MAXLBL = 2  '下から計算する
        ANYLBL = 3  '数字を入力
    End Enum


    '''<summary>スプリット１のライン</summary>
    Public stLIneSp1_1() As Line
    '''<summary>スプリット１のライン</summary>
    Public stLIneSp1_2() As Line
    '''<summary>スプリット２のライン</summary>
    Public stLIneSp2_1() As Line
    '''<summary>スプリット２のライン</summary>
    Public stLIneSp2_2() As Line
    '''<summary>スプリット２のライン</summary>
    Public stLIneSp2_3() As Line
    '''<summary>スプリット３のライン</summary>
    Public stLIneSp3_1() As Line
    '''<summary>スプリット３のライン</summary>
    Public stLIneSp3_2() As Line
    '''<summary>スプリット３のライン</summary>
    Public stLIneSp3_3() As Line
    '''<summary>スプリット３のライン</summary>
    Public stLIneSp3_4() As Line
    '''<summary>スプリット１の台形</summary>
    Public stTrape1_1() As Trape
    '''<summary>スプリット１の台形</summary>
    Public stTrape1_2() As Trape
    '''<summary>スプリット２の台形</summary>
    Public stTrape2_1() As Trape
    '''<summary>スプリット２の台形</summary>
    Public stTrape2_2() As Trape
    '''<summary>スプリット２の台形</summary>
    Public stTrape2_3() As Trape
    '''<summary>スプリット３の台形</summary>
    Public stTrape3_1() As Trape
    '''<summary>スプリット３の台形</summary>
    Public stTrape3_2() As Trape
    '''<summary>スプリット３の台形</summary>
    Public stTrape3_3() As Trape
    '''<summary>スプリット３の台形</summary>
    Public stTrape3_4() As Trape
    '''<summary>スプリット消去の時の選択されたエレメントの番号</summary>
    Public iFrstNumbr As Integer
    '''<summary>スプリット消去の時の選択されたエレメントの番号</summary>
    Public iScndNumbr As Integer
    ''' <summary>
    ''' The single shared instance is created when the module is first accessed, and every caller
    ''' uses that same object.
    ''' </summary>
    Public MyCal As New ClassLibraryThings.Calculation2D()

    ''' <summary>見出し枠(構造体)</summary>
    Structure MBox
        ''' <summary>
        ''' A default MBox has all three positions at (0, 0).
        ''' </summary>
        Dim NumPst As Point
        Dim Lvl1Pst As Point
        Dim Lvl2Pst As Point
        ''' <summary>
        ''' Box and Sikir are Nothing in a fresh MBox until code allocates them.
        ''' </summary>
        Dim Box() As Line
        Dim Sikir() As Line
    End Structure

    ''' <summary>見出しの位置</summary>
    Public Enum MdsPst_SET
        ''' <summary>
        ''' TR is 0, so a zero-initialized Integer or MdsPst_SET value already means TR, unlike
        ''' POSITION_SET below.
        ''' </summary>
        TR = 0
        BR = 1
        BL = 2
        TL = 3
    End Enum

    ''' <summary>見出し(構造体)</summary>
    Structure Midashi
        ''' <summary>
        ''' In a fresh Midashi the three strings are Nothing and Hikid is unallocated.
        ''' </summary>
        Dim BoxPst As Point
        Dim NumStr As String
        Dim Lvl1Str As String
        Dim Lvl2Str As String
        Dim Hikid() As Line
    End Structure

    ''' <summary>
    ''' Numbering starts at 1, so a value of 0 is not a member of this enum.
    ''' </summary>
    Public Enum POSITION_SET
        STRTPNT = 1
        MDDLPNT = 2
        ENDPNT = 3
    End Enum

    ''' <summary>表(構造体)</summary>
    Structure Table
        ''' <summary>
        ''' Rows and Columns hold Line structures, and in a fresh Table both arrays are Nothing.
        ''' </summary>
        Dim Rows() As Line
        Dim Columns() As Line
        Dim TopMdsPst() As Point
        ''' <summary>
        ''' CntnsPst is two-dimensional, and its bounds are whatever the ReDim that creates it sets.
        ''' </summary>
        Dim CntnsPst(,) As Point
        Dim BtmSum1Pst() As Point
        Dim BtmSum2Pst() As Point
        Dim BtmSum3Pst() As Point
    End Structure

    ''' <summary>投影図(構造体)</summary>
    Structure Touei
        ''' <summary>
        ''' Square is an array and is Nothing by default, while the other four Line fields are
        ''' embedded values that always exist, zeroed to (0, 0).
        ''' </summary>
        Dim Square() As Line
        Dim SunpMain As Line
        Dim SunpSubS As Line
        Dim SunpSubE As Line
        Dim GL_Line As Line
    End Structure

    ''' <summary>台形データ(構造体)</summary>
    Structure Trape
        ''' <summary>
        ''' Every height and length in Trape is a Double that starts at 0.0 in a new element.
        ''' </summary>
        Dim Lngth As Double
        Dim PreHgt As Double
        Dim AftHgt As Double
        Dim StHgt As Double
        Dim EnHgt As Double
        Dim SameStHgt As Double
        Dim SameEnHgt As Double
        Dim SqrSum As Double
    End Structure
End Module
