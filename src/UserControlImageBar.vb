''' <summary>
''' The bar under the preview, beside the zoom and rotate buttons.
''' </summary>
Public Class UserControlImageBar
    Inherits UserControl

End Class
