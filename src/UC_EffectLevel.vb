''' <summary>
''' The effect level of the colour style: 1 to 3, captioned in the window by Label_StyleValue1/2/3.
''' </summary>
Public Class UC_EffectLevel
    Inherits UserControl

    Private Slider_Level As New Slider With {.Minimum = 1, .Maximum = 3, .Value = 3, .TickFrequency = 1, .IsSnapToTickEnabled = True, .TickPlacement = Primitives.TickPlacement.BottomRight}

    Public Sub New()
        Content = Slider_Level
    End Sub

    Public ReadOnly Property Level As Integer
        Get
            Return Slider_Level.Value
        End Get
    End Property
End Class
