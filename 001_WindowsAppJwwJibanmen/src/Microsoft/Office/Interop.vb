Namespace Microsoft.Office
''' <summary>
''' Empty class with no members; it adds no behaviour here.
''' </summary>
Friend Class Interop
End Class
End Namespace
