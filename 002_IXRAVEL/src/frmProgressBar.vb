''' <summary>
''' Declares the class and adds no fields, methods or behavior.
''' </summary>
Public Class frmProgressBar

End Class
