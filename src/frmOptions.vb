''' <summary>
''' Shows the program's settings (clsOptions) in a property grid; the caller applies them on OK.
''' </summary>
Public Class frmOptions
End Class
