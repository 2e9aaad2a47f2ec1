''' <summary>
''' Stand-in for the text-ad control. Ads are not served here, so it is a plain control that shows
''' nothing.
''' </summary>
Public Class MyTextad
    Inherits System.Windows.Controls.UserControl

End Class
