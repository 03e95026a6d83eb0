''' <summary>
''' Holds the program's shared state as public module fields: data file paths under the working
''' directory, string arrays for their contents, layer, line and text type settings, computed
''' geometry, and totals with their formatted strings. Line and Point describe 2D segments, and
''' Table, Midashi, MBox and Touei group such segments with text anchor points. Every member is
''' public, so any code can read or overwrite it, and values persist between calls. TableMake reads
''' siTxtTypeH, siTxtTypeW and iTblNum and writes stTable, so those three must be set before it
''' runs.
''' </summary>
Public Module Hairetsu
    ''' <summary>
    ''' A single shared calculator instance, created when the module is first used and reused by
    ''' every caller.
    ''' </summary>
    Public MyCal As New ClassLibraryThings.Calculation2D
    Public sArrayL() As String
    Public sArrayF() As String
    Public sArrayI() As String
    Public sArrayD() As String
    Public sArrayD2() As String
    Public sArrayJ() As String
    Public filename As String
    Public stTrape() As Trape
    Public stLine() As Line
    Public stPolyline() As Point
    Public sLayerG As String
    Public sLayerY As String
    Public sCngLayerG As String
    Public sCngLayerY As String
    ''' <summary>
    ''' These paths are built once, at module initialization, from the working directory at that
    ''' moment; a later directory change does not update them.
    ''' </summary>
    Public sFilePathJ As String = IO.Directory.GetCurrentDirectory + "\jwc_temp.txt"
    Public sFilePathD As String = IO.Directory.GetCurrentDirectory + "\DATA.ini"
    Public sFilePathD2 As String = IO.Directory.GetCurrentDirectory + "\DATA2.ini"
    Public sFilePathI As String = IO.Directory.GetCurrentDirectory + "\Initialize.ini"
    Public sFilePathF As String = IO.Directory.GetCurrentDirectory + "\Frequency.ini"
    Public sFilePathL As String = IO.Directory.GetCurrentDirectory + "\LicenseKey.ini"
    Public Hght1() As Double
    Public Hght2() As Double
    Public iLnType As Integer
    Public iCngLnType As Integer
    Public iTxtType As Integer
    Public iCngTxtType As Integer
    Public siTxtTypeH As Single
    Public siTxtTypeW As Single
    Public siTxtTypeD As Single
    Public stMidashi() As Midashi
    Public stMBox As MBox
    Public stMBox2 As MBox
    Public stTouei() As Touei
    Public iScale As Double
    Public stTable As Table
    Public dTotalSum As Double
    Public dTotalLng As Double
    Public dAverage As Double
    Public sEachRng() As String
    Public sEachLngth() As String
    Public sEachCal1() As String
    Public sEachCal2() As String
    Public sEachSum() As String
    Public sTotalSum As String
    Public sTotalLng As String
    Public sLastCal As String
    Public sAverage As String
    Public sAvrGL As String
    Public dMaxLng As Double
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds three values, indices 0 to 2.
    ''' </summary>
    Public returnPnt(2) As Double
    Public TblFlag() As Integer
    Public HghtScale As Integer
    Public iColor As Integer
    Public sTextH As Single
    Public iBldNum As Integer
    Public siPtch As Single
    Public iTblNum As Integer
    Public stShukei() As Shukei
    Public iRound As Integer
    Public sArrayFrmAcad() As String
    Public Structure Touei
        Dim Square() As Line
        Dim SunpMain As Line
        Dim SunpSubS As Line
        Dim SunpSubE As Line
        Dim GL_Line As Line
    End Structure
    Public Structure Midashi
        Dim BoxPst As Point
        Dim NumStr As String
        Dim Lvl1Str As String
        Dim Lvl2Str As String
        Dim Hikid() As Line
    End Structure
    Public Enum MdsPst_SET
        TR
        BR
        BL
        TL
    End Enum
    Public Structure MBox
        Dim NumPst As Point
        Dim Lvl1Pst As Point
        Dim Lvl2Pst As Point
        Dim Box() As Line
        Dim Sikir() As Line
    End Structure
    Public Structure Trape
        Dim Lngth As Double
        Dim StHgt As Double
        Dim EnHgt As Double
        Dim SqrSum As Double
    End Structure
    Public Structure Line
        Dim StPoint As Point
        Dim EnPoint As Point
    End Structure
    Public Structure Point
        Dim ptX As Double
        Dim ptY As Double
    End Structure
    ''' <summary>
    ''' Has the same fields as Point but is a separate type; values must be copied field by field
    ''' between the two.
    ''' </summary>
    Public Structure Point_type
        Dim ptX As Double
        Dim ptY As Double
    End Structure
    ''' <summary>
    ''' TableMake fills this: Rows are horizontal rules, Columns vertical rules, and the remaining
    ''' arrays are text anchor points, with CntnsPst indexed as (data row, column 0 to 2).
    ''' </summary>
    Public Structure Table
        Dim Rows() As Line
        Dim Columns() As Line
        Dim TopMdsPst() As Point
        Dim CntnsPst(,) As Point
        Dim BtmSum1Pst() As Point
        Dim BtmSum2Pst() As Point
        Dim BtmSum3Pst() As Point
    End Structure
    Public Structure Shukei
        Dim Num As String
        Dim Menseki As String
        Dim Shutyou As String
        Dim pstnX As Double
        Dim pstnY As Double
    End Structure
End Module
