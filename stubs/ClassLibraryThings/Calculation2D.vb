''' <summary>
''' Replacement for the ClassLibraryThings library, which no registry serves: the plane vector
''' helpers that both programs call, computed for real.
''' </summary>
Public Class Calculation2D

    ''' <summary>
    ''' Direction of the vector from the first point to the second, in radians from 0 up to 2π.
    ''' </summary>
    Public Function VecDirection(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim rad As Double = Math.Atan2(y2 - y1, x2 - x1)
        If rad < 0 Then rad += 2 * Math.PI
        Return rad
    End Function

    ''' <summary>
    ''' Unit vector from the first point to the second.
    ''' </summary>
    Public Function AxisToUnitC(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As UnitVector
        Dim lng As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        Return New UnitVector With {.amtX = (x2 - x1) / lng, .amtY = (y2 - y1) / lng}
    End Function

    ''' <summary>
    ''' Normal of a unit vector: the vector turned a quarter turn counter-clockwise, to its left.
    ''' </summary>
    Public Function NormalVectorLC(v As UnitVector) As UnitVector
        Return New UnitVector With {.amtX = -v.amtY, .amtY = v.amtX}
    End Function

End Class

Public Structure UnitVector
    Public amtX As Double
    Public amtY As Double
End Structure
