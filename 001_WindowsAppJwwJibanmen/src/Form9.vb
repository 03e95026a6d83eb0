''' <summary>
''' Declares an empty class body that adds no fields, methods or event handlers of its own.
''' </summary>
Public Class Form9

End Class
