''' <summary>
''' The logo band under the top header. The forms' designers set its background image.
''' </summary>
Public Class LogoThemejk
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub
End Class
