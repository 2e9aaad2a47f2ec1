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
    End Class

End Namespace
