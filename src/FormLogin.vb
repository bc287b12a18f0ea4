''' <summary>
''' The login dialog that FormMDI_Load shows when SkipsLogin is False (it is always set True).
''' </summary>
Public Class FormLogin
    Inherits System.Windows.Forms.Form
End Class
