' Inverts a WPF Visibility value in both binding directions, showing an element when its source is
' not visible.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class VisibilityNotVisible
	Implements IValueConverter

	''' <summary>
	''' Method to convert not visible to visible or visible to collapsed
	''' </summary>
	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
		Try
			' Only Visible becomes Collapsed; Hidden and Collapsed both become Visible.
			If value = Visibility.Visible Then Return Visibility.Collapsed Else Return Visibility.Visible
		Catch ex As Exception
			' A comparison that throws yields Nothing rather than an exception.
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Convert the visibility
	''' </summary>
	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
		Try
			' Same mapping as Convert, so it undoes Convert for Visible and Collapsed.
			If value = Visibility.Visible Then Return Visibility.Collapsed Else Return Visibility.Visible
		Catch ex As Exception
			Return Nothing
		End Try
	End Function
End Class
