''' <summary>
''' An empty form class; it declares no fields, handlers or logic.
''' </summary>
Public Class Form2
End Class
