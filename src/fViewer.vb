''' <summary>
''' Declares the viewer form with no members of its own.
''' </summary>
Public Class fViewer

End Class
