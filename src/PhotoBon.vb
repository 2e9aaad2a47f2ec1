Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Media.Imaging

Namespace DalleRoFunction.PhotoBon

    Public Class mySetting
        ''' <summary>
        ''' The sizes the longer side can be reduced to, in ascending order.
        ''' </summary>
        Public ResizeList As New List(Of ResizeSetting)

        Public Sub New()
            For Each W As Integer In {640, 800, 1024, 1280, 1600, 1920, 2560, 3840}
                ResizeList.Add(New ResizeSetting With {.W = W})
            Next
        End Sub

        Public Class ResizeSetting
            Public W As Integer
        End Class
    End Class

    Public Class T_ImageList
        Inherits ObservableCollection(Of T_Image)
    End Class

    Public Class T_Image
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property FileName As String

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FileName)
            End Get
        End Property

        Private _ImageIndex As Integer
        ''' <summary>
        ''' The item's position in the list; the delete button's Tag is bound to it.
        ''' </summary>
        Public Property ImageIndex As Integer
            Get
                Return _ImageIndex
            End Get
            Set(value As Integer)
                _ImageIndex = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ImageIndex"))
            End Set
        End Property

        ''' <summary>
        ''' 0, 90, 180 or 270 degrees, clockwise.
        ''' </summary>
        Public Rotation As Integer

        ''' <summary>
        ''' The part of the image that is kept, as fractions of its width and height.
        ''' </summary>
        Public Crop As New Rect(0, 0, 1, 1)

        ''' <summary>
        ''' The crop, then the rotation, of the image decoded from this item's file.
        ''' </summary>
        Public Function Transform(ByVal Source As BitmapSource) As BitmapSource
            Dim Part As New Int32Rect(Int(Crop.X * Source.PixelWidth), Int(Crop.Y * Source.PixelHeight),
                                      Math.Max(1, Int(Crop.Width * Source.PixelWidth)), Math.Max(1, Int(Crop.Height * Source.PixelHeight)))
            Return New TransformedBitmap(New CroppedBitmap(Source, Part), New RotateTransform(Rotation))
        End Function
    End Class

    Public Module PhotoPixels
        ''' <summary>
        ''' Red where all three channels of the image are 250 or more, transparent elsewhere.
        ''' </summary>
        Public Function ShowLight(ByVal Source As BitmapSource) As BitmapSource
            Dim Pixels() As Byte = GetPixels(Source)
            For I = 0 To Pixels.Length - 4 Step 4
                If Pixels(I) >= 250 AndAlso Pixels(I + 1) >= 250 AndAlso Pixels(I + 2) >= 250 Then
                    Pixels(I) = 0 : Pixels(I + 1) = 0 : Pixels(I + 2) = 255 : Pixels(I + 3) = 255
                Else
                    Pixels(I + 3) = 0
                End If
            Next
            Return BitmapSource.Create(Source.PixelWidth, Source.PixelHeight, Source.DpiX, Source.DpiY, PixelFormats.Bgra32, Nothing, Pixels, Source.PixelWidth * 4)
        End Function

        ''' <summary>
        ''' The image's pixels as Bgra32, row after row.
        ''' </summary>
        Public Function GetPixels(ByVal Source As BitmapSource) As Byte()
            Dim Bgra As New FormatConvertedBitmap(Source, PixelFormats.Bgra32, Nothing, 0)
            Dim Pixels(Bgra.PixelWidth * Bgra.PixelHeight * 4 - 1) As Byte
            Bgra.CopyPixels(Pixels, Bgra.PixelWidth * 4, 0)
            Return Pixels
        End Function
    End Module

End Namespace
