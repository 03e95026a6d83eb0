''' <summary>
''' Plain stand-in for AutoCAD, which can't be had here: only the members that the two
''' programs call. Each entity added prints one line to standard output, so a run shows what
''' would have been drawn.
''' </summary>
Public Class AcadApplication
    Public Property Visible As Boolean
    Public ReadOnly Property ActiveDocument As New AcadDocument
End Class

Public Class AcadDocument
    Public ReadOnly Property Linetypes As New AcadLineTypes
    Public Property ActiveLinetype As Object = Linetypes.Item("Continuous")
    Public ReadOnly Property ModelSpace As New AcadModelSpace
    Public ReadOnly Property Utility As New AcadUtility
End Class

Public Class AcadLineType
    Public Property Name As String
End Class

''' <summary>
''' A new drawing holds Continuous only; Item fails for a linetype that was not loaded.
''' </summary>
Public Class AcadLineTypes
    Private ReadOnly Loaded As New Dictionary(Of String, AcadLineType)(StringComparer.OrdinalIgnoreCase) From {
        {"Continuous", New AcadLineType With {.Name = "Continuous"}}}

    Public Function Item(Index As Object) As AcadLineType
        If Not Loaded.ContainsKey(Index) Then Throw New ArgumentException("Key not found: " & Index)
        Return Loaded(Index)
    End Function

    Public Sub Load(Name As String, FileName As String)
        Loaded(Name) = New AcadLineType With {.Name = Name}
    End Sub
End Class

Public Class AcadUtility
    ''' <summary>
    ''' Answers as a pick at the origin would.
    ''' </summary>
    Public Function GetPoint(Optional Point As Object = Nothing, Optional Prompt As Object = Nothing) As Object
        Console.WriteLine("PICK " & Prompt)
        Return New Double() {0, 0, 0}
    End Function
End Class

Public Class AcadText
    Public Property TextString As String
    Public Property InsertionPoint As Double()
    Public Property Height As Double
    Public Property Rotation As Double

    Public Sub Rotate(BasePoint As Object, RotationAngle As Double)
        Rotation += RotationAngle
        Console.WriteLine("ROTATE " & TextString & " " & Pt(BasePoint) & " " & RotationAngle)
    End Sub
End Class

Public Class AcadModelSpace
    Public Sub AddLine(StartPoint As Object, EndPoint As Object)
        Console.WriteLine("LINE " & Pt(StartPoint) & " " & Pt(EndPoint))
    End Sub

    Public Function AddText(TextString As String, InsertionPoint As Object, Height As Double) As AcadText
        Console.WriteLine("TEXT " & Pt(InsertionPoint) & " " & Height & " " & TextString)
        Return New AcadText With {.TextString = TextString, .InsertionPoint = InsertionPoint, .Height = Height}
    End Function

    Public Sub AddCircle(Center As Object, Radius As Double)
        Console.WriteLine("CIRCLE " & Pt(Center) & " " & Radius)
    End Sub
End Class

Friend Module AcadPoint
    ''' <summary>
    ''' X,Y of a point array.
    ''' </summary>
    Friend Function Pt(p As Object) As String
        Return p(0) & "," & p(1)
    End Function
End Module

Namespace Global
    ''' <summary>
    ''' Stands for Visual Basic's GetObject, which under Mono can't attach to a running program:
    ''' the class AutoCAD.Application answers with the one running stand-in. Being in the global
    ''' namespace, it is found before the Microsoft.VisualBasic import.
    ''' </summary>
    Public Module AcadGetObject
        Public ReadOnly RunningAcad As New AutoCAD.AcadApplication

        Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
            If [Class] = "AutoCAD.Application" Then Return RunningAcad
            Return Interaction.GetObject(PathName, [Class])
        End Function
    End Module
End Namespace
