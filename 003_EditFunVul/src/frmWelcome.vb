''' <summary>
''' Empty form class with no members or event handlers.
''' </summary>
Public Class frmWelcome

End Class
