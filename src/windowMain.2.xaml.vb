Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports Generic = System.Collections.Generic
Imports Shell = System.Windows.Shell

Imports System.Drawing
Imports System.Runtime.InteropServices

Partial Public Class WindowMain
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector

    Friend WithEvents MyTextad As Photo_Sysatec.MyTextad

    Friend WithEvents Grid_ctrl As System.Windows.Controls.Grid

    Friend WithEvents Slider_ImageSize As System.Windows.Controls.Slider

    Friend WithEvents TextBlock_ResizeText As System.Windows.Controls.TextBlock

    Friend WithEvents Label_ImageSize1 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_ImageSize2 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_ColorStyle As System.Windows.Controls.TextBlock

    Friend WithEvents ListBox_ColorStyle As System.Windows.Controls.ListBox

    Friend WithEvents Label_StyleValue As System.Windows.Controls.TextBlock

    Friend WithEvents Label_Light As System.Windows.Controls.TextBlock

    Friend WithEvents Slider_Light As System.Windows.Controls.Slider

    Friend WithEvents Label_Light1 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_Light2 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_WhiteBlance As System.Windows.Controls.TextBlock

    Friend WithEvents Slider_WhiteBlance As System.Windows.Controls.Slider

    Friend WithEvents Label_WhiteBlance1 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_WhiteBlance2 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_StyleValue1 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_StyleValue3 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_StyleValue2 As System.Windows.Controls.TextBlock

    Friend WithEvents EffectLevel As Photo_Sysatec.UC_EffectLevel

    Friend WithEvents grid2 As System.Windows.Controls.Grid

    Friend WithEvents Button_Apply As System.Windows.Controls.Button

    Friend WithEvents Button_ApplyAll As System.Windows.Controls.Button

    Friend WithEvents Button_compare As System.Windows.Controls.Button

    ''' <summary>
    ''' The field is typed DockPanel, so the element with this name in the XAML must be a DockPanel
    ''' whatever the name suggests.
    ''' </summary>
    Friend WithEvents Grid_HelpApply As System.Windows.Controls.DockPanel

    Friend WithEvents TextBlock_HelpApply As System.Windows.Controls.TextBlock

    Friend WithEvents rectangle As System.Windows.Shapes.Rectangle

    Friend WithEvents gridInfo As System.Windows.Controls.Grid

    Friend WithEvents DockImageInfo As System.Windows.Controls.DockPanel

    Friend WithEvents ImageBar As Photo_Sysatec.UserControlImageBar

    Friend WithEvents Button_Zoomout As System.Windows.Controls.Button

    Friend WithEvents Slider_zoom As System.Windows.Controls.Slider

    Friend WithEvents Button_Zoomin As System.Windows.Controls.Button

    Friend WithEvents ButtonAutoSize As System.Windows.Controls.Button

    Friend WithEvents ButtonRoateL As System.Windows.Controls.Button

    Friend WithEvents ButtonRoateR As System.Windows.Controls.Button

    Friend WithEvents ButtonCrop As System.Windows.Controls.Button

    Friend WithEvents CheckBox_ImageInfo As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' G_image and Grid_Image are separate elements, and neither name can be used for the other.
    ''' </summary>
    Friend WithEvents G_image As System.Windows.Controls.Grid

    Friend WithEvents Grid_Image As System.Windows.Controls.Grid

    Friend WithEvents Grid_ImageColumn_source As System.Windows.Controls.ColumnDefinition

    Friend WithEvents Grid_ImageColumn_output As System.Windows.Controls.ColumnDefinition

    Friend WithEvents Border_Source As System.Windows.Controls.Border

    Friend WithEvents Image_source As System.Windows.Controls.Image

    Friend WithEvents TextBlock_ImageSource As System.Windows.Controls.TextBlock

    Friend WithEvents Grid_ImageOutput As System.Windows.Controls.Grid

    Friend WithEvents Border_Output As System.Windows.Controls.Border

    Friend WithEvents Image_output As System.Windows.Controls.Image

    Friend WithEvents TextBlock_ImageOutput As System.Windows.Controls.TextBlock

    Friend WithEvents GridSplitterImageSource As System.Windows.Controls.GridSplitter

    Friend WithEvents Image_ShowLight As System.Windows.Controls.Image

    Friend WithEvents Grid_HelpOpen As System.Windows.Controls.DockPanel

    Friend WithEvents TextBlock_HelpOpen As System.Windows.Controls.TextBlock

    Friend WithEvents GridSplitterImageList As System.Windows.Controls.GridSplitter

    Friend WithEvents MsgGrid As System.Windows.Controls.Grid

    Friend WithEvents grid1 As System.Windows.Controls.Grid

    Friend WithEvents textBlock_ProgressTitle As System.Windows.Controls.TextBlock

    Friend WithEvents ProgressBar1 As System.Windows.Controls.ProgressBar

    Friend WithEvents ViewBox_Progress As System.Windows.Controls.Viewbox

    Friend WithEvents Path_Progress1 As System.Windows.Shapes.Path

    Friend WithEvents Path_Progress2 As System.Windows.Shapes.Path

    Friend WithEvents Button_Stop As System.Windows.Controls.Button

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/Photo-GalnoDex;component/windowmain.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Builds an event delegate bound to this window from a handler's name given as a string. The
    ''' attribute makes the debugger step over this method rather than into it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        ' The handler name is matched against instance methods of this window. If no method of
        ' that name fits delegateType's signature, CreateDelegate throws ArgumentException. A
        ' renamed handler must therefore be renamed wherever its name is supplied as a string.
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
End Class
