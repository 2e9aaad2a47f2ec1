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
        ''' The file that the last Apply wrote, or Nothing.
        ''' </summary>
        Public OutputFile As String

        ''' <summary>
        ''' The crop, then the rotation, of the image decoded from this item's file.
        ''' </summary>
        Public Function Transform(ByVal Source As BitmapSource) As BitmapSource
            Dim Part As New Int32Rect(Int(Crop.X * Source.PixelWidth), Int(Crop.Y * Source.PixelHeight),
                                      Math.Max(1, Int(Crop.Width * Source.PixelWidth)), Math.Max(1, Int(Crop.Height * Source.PixelHeight)))
            Return New TransformedBitmap(New CroppedBitmap(Source, Part), New RotateTransform(Rotation))
        End Function
    End Class

    ''' <summary>
    ''' The window's values that Apply and Apply all use.
    ''' </summary>
    Public Class T_ApplySetting
        ''' <summary>
        ''' 0 Original, 1 Vivid, 2 Black and white, 3 Sepia.
        ''' </summary>
        Public Style As Integer
        ''' <summary>
        ''' 1 to 3: the styled colour is blended with the original by Level / 3.
        ''' </summary>
        Public Level As Integer
        Public Light As Double
        Public WhiteBalance As Double
        ''' <summary>
        ''' The longer side of the result, or 0 for the original size.
        ''' </summary>
        Public ResizeW As Integer

        ''' <summary>
        ''' Writes the item's file, cropped, rotated, resized and coloured, to its OutputFile: Int32
        ''' width, Int32 height, then the Bgra32 rows.
        ''' </summary>
        Public Sub Apply(ByVal Image As T_Image)
            Dim Source As BitmapSource
            Using Stream As FileStream = File.OpenRead(Image.FileName)
                Source = Image.Transform(BitmapFrame.Create(Stream, BitmapCreateOptions.None, BitmapCacheOption.OnLoad))
            End Using
            Dim Longer As Integer = Math.Max(Source.PixelWidth, Source.PixelHeight)
            If ResizeW > 0 AndAlso ResizeW < Longer Then
                Source = New TransformedBitmap(Source, New ScaleTransform(ResizeW / Longer, ResizeW / Longer))
            End If
            Dim Pixels() As Byte = GetPixels(Source)
            For I = 0 To Pixels.Length - 4 Step 4
                Dim B As Double = Pixels(I), G As Double = Pixels(I + 1), R As Double = Pixels(I + 2)
                Dim Gray As Double = 0.299 * R + 0.587 * G + 0.114 * B
                Dim SR As Double = R, SG As Double = G, SB As Double = B
                Select Case Style
                    Case 1 : SR = Gray + (R - Gray) * 1.5 : SG = Gray + (G - Gray) * 1.5 : SB = Gray + (B - Gray) * 1.5
                    Case 2 : SR = Gray : SG = Gray : SB = Gray
                    Case 3 : SR = 0.393 * R + 0.769 * G + 0.189 * B : SG = 0.349 * R + 0.686 * G + 0.168 * B : SB = 0.272 * R + 0.534 * G + 0.131 * B
                End Select
                Pixels(I + 2) = ToByte(R + (SR - R) * Level / 3 + Light + WhiteBalance / 2)
                Pixels(I + 1) = ToByte(G + (SG - G) * Level / 3 + Light)
                Pixels(I) = ToByte(B + (SB - B) * Level / 3 + Light - WhiteBalance / 2)
            Next
            If Image.OutputFile Is Nothing Then Image.OutputFile = Path.GetTempFileName()
            Using Output As New BinaryWriter(File.Create(Image.OutputFile))
                Output.Write(Source.PixelWidth)
                Output.Write(Source.PixelHeight)
                Output.Write(Pixels)
            End Using
        End Sub

        Private Shared Function ToByte(ByVal Value As Double) As Byte
            Return Math.Min(255, Math.Max(0, Value))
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
