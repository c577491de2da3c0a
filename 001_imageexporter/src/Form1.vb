''' <summary>
''' Declares the form class; it defines no members of its own.
''' </summary>
Public Class Form1

End Class
