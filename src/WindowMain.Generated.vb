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

    ''' <summary>
    ''' Connect fills this field with connection id 4. Like every WithEvents field here, it stays
    ''' Nothing until InitializeComponent has loaded the markup, so code that runs before that call
    ''' must not read it.
    ''' </summary>
    Friend WithEvents MyTextad As Photo_Sysatec.MyTextad

    ''' <summary>
    ''' Set from connection id 35, the first id after the image bar's controls, so this grid follows
    ''' them in the markup.
    ''' </summary>
    Friend WithEvents Grid_ctrl As System.Windows.Controls.Grid

    ''' <summary>
    ''' Set from id 37. Ids 36 to 39 show that the resize caption and both range labels surround
    ''' this slider in the markup.
    ''' </summary>
    Friend WithEvents Slider_ImageSize As System.Windows.Controls.Slider

    Friend WithEvents TextBlock_ResizeText As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set from id 39, after Label_ImageSize2 at id 38, because ids follow the markup order rather
    ''' than the order of these fields.
    ''' </summary>
    Friend WithEvents Label_ImageSize1 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_ImageSize2 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_ColorStyle As System.Windows.Controls.TextBlock

    Friend WithEvents ListBox_ColorStyle As System.Windows.Controls.ListBox

    ''' <summary>
    ''' Set from id 42, between the style list at 41 and the effect level control at 43.
    ''' </summary>
    Friend WithEvents Label_StyleValue As System.Windows.Controls.TextBlock

    Friend WithEvents Label_Light As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set from id 48. Its two range labels come next, Label_Light2 at 49 and Label_Light1 at 50.
    ''' </summary>
    Friend WithEvents Slider_Light As System.Windows.Controls.Slider

    Friend WithEvents Label_Light1 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_Light2 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_WhiteBalance As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set from id 52, followed by Label_WhiteBalance2 at 53 and Label_WhiteBalance1 at 54.
    ''' </summary>
    Friend WithEvents Slider_WhiteBalance As System.Windows.Controls.Slider

    Friend WithEvents Label_WhiteBalance1 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_WhiteBalance2 As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Label_StyleValue1, 2 and 3 get ids 44, 45 and 46 in that order, although the fields are
    ''' declared as 1, 3, 2.
    ''' </summary>
    Friend WithEvents Label_StyleValue1 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_StyleValue3 As System.Windows.Controls.TextBlock

    Friend WithEvents Label_StyleValue2 As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set from id 43. Its Level property reads the snapping slider inside UC_EffectLevel, whose
    ''' minimum is 1, maximum 3 and tick step 1, so it gives a whole number from 1 to 3.
    ''' </summary>
    Friend WithEvents EffectLevel As Photo_Sysatec.UC_EffectLevel

    Friend WithEvents grid2 As System.Windows.Controls.Grid

    ''' <summary>
    ''' Set from id 56. Connect only stores this button and Button_ApplyAll at id 57; it attaches no
    ''' Click handler to either of them.
    ''' </summary>
    Friend WithEvents Button_Apply As System.Windows.Controls.Button

    Friend WithEvents Button_ApplyAll As System.Windows.Controls.Button

    ''' <summary>
    ''' Set from id 58, the last button of the apply row before the apply help panel at 59.
    ''' </summary>
    Friend WithEvents Button_compare As System.Windows.Controls.Button

    ''' <summary>
    ''' The field is typed DockPanel, so the element with this name in the XAML must be a DockPanel
    ''' whatever the name suggests.
    ''' </summary>
    Friend WithEvents Grid_HelpApply As System.Windows.Controls.DockPanel

    Friend WithEvents TextBlock_HelpApply As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set from id 60, placed between Grid_HelpApply at 59 and TextBlock_HelpApply at 61 in the
    ''' markup.
    ''' </summary>
    Friend WithEvents rectangle As System.Windows.Shapes.Rectangle

    Friend WithEvents gridInfo As System.Windows.Controls.Grid

    Friend WithEvents DockImageInfo As System.Windows.Controls.DockPanel

    ''' <summary>
    ''' Set from id 25. The ids 26 to 34 that follow are the zoom, auto-size, rotate, crop and
    ''' check-box controls next to the bar.
    ''' </summary>
    Friend WithEvents ImageBar As Photo_Sysatec.UserControlImageBar

    Friend WithEvents Button_Zoomout As System.Windows.Controls.Button

    ''' <summary>
    ''' Set from id 27, between the zoom-out button at 26 and the zoom-in button at 28.
    ''' </summary>
    Friend WithEvents Slider_zoom As System.Windows.Controls.Slider

    Friend WithEvents Button_Zoomin As System.Windows.Controls.Button

    Friend WithEvents ButtonAutoSize As System.Windows.Controls.Button

    Friend WithEvents ButtonRotateL As System.Windows.Controls.Button

    Friend WithEvents ButtonRotateR As System.Windows.Controls.Button

    Friend WithEvents ButtonCrop As System.Windows.Controls.Button

    ''' <summary>
    ''' Set from id 34, right after the check box at 33 that Connect stores in ButtonShowLight.
    ''' </summary>
    Friend WithEvents CheckBox_ImageInfo As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' G_image and Grid_Image are separate elements, and neither name can be used for the other.
    ''' </summary>
    Friend WithEvents G_image As System.Windows.Controls.Grid

    ''' <summary>
    ''' Set from id 9, right after G_image at 8, and followed by its two column definitions at 10
    ''' and 11.
    ''' </summary>
    Friend WithEvents Grid_Image As System.Windows.Controls.Grid

    ''' <summary>
    ''' A ColumnDefinition is not a visual element, yet it can be named in markup, and it is stored
    ''' here from id 10 like the controls.
    ''' </summary>
    Friend WithEvents Grid_ImageColumn_source As System.Windows.Controls.ColumnDefinition

    Friend WithEvents Grid_ImageColumn_output As System.Windows.Controls.ColumnDefinition

    ''' <summary>
    ''' Set from id 12. The source border, its image, the light image and the caption take ids 12 to
    ''' 15 in that order.
    ''' </summary>
    Friend WithEvents Border_Source As System.Windows.Controls.Border

    Friend WithEvents Image_source As System.Windows.Controls.Image

    Friend WithEvents TextBlock_ImageSource As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set from id 17. The output side repeats the source side's layout, with border, image and
    ''' caption at ids 18 to 20.
    ''' </summary>
    Friend WithEvents Grid_ImageOutput As System.Windows.Controls.Grid

    Friend WithEvents Border_Output As System.Windows.Controls.Border

    Friend WithEvents Image_output As System.Windows.Controls.Image

    Friend WithEvents TextBlock_ImageOutput As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set from id 16, which puts this splitter between the source side and the output side in the
    ''' markup.
    ''' </summary>
    Friend WithEvents GridSplitterImageSource As System.Windows.Controls.GridSplitter

    Friend WithEvents Image_ShowLight As System.Windows.Controls.Image

    ''' <summary>
    ''' This field is typed DockPanel, like Grid_HelpApply, so its element in the markup must be a
    ''' DockPanel. It is set from id 21.
    ''' </summary>
    Friend WithEvents Grid_HelpOpen As System.Windows.Controls.DockPanel

    Friend WithEvents TextBlock_HelpOpen As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set from id 7, the first id after the image list at 5 and the templated element at 6.
    ''' </summary>
    Friend WithEvents GridSplitterImageList As System.Windows.Controls.GridSplitter

    ''' <summary>
    ''' Set from id 62. grid1, the progress view box, both progress paths, the title, the bar and
    ''' Button_Stop follow at ids 63 to 69.
    ''' </summary>
    Friend WithEvents MsgGrid As System.Windows.Controls.Grid

    Friend WithEvents grid1 As System.Windows.Controls.Grid

    Friend WithEvents textBlock_ProgressTitle As System.Windows.Controls.TextBlock

    Friend WithEvents ProgressBar1 As System.Windows.Controls.ProgressBar

    ''' <summary>
    ''' Set from id 64, directly before the two paths at 65 and 66 and before the progress title at
    ''' 67.
    ''' </summary>
    Friend WithEvents ViewBox_Progress As System.Windows.Controls.Viewbox

    Friend WithEvents Path_Progress1 As System.Windows.Shapes.Path

    Friend WithEvents Path_Progress2 As System.Windows.Shapes.Path

    ''' <summary>
    ''' Id 69 is the highest id that Connect handles.
    ''' </summary>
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
    ''' <summary>
    ''' Guards InitializeComponent so the markup is loaded at most once. It is set before
    ''' LoadComponent runs, and Connect also sets it for any id it does not recognise.
    ''' </summary>
    Private _contentLoaded As Boolean

    ''' <summary>
    ''' The XAML loader calls this during LoadComponent once for each element in the markup that
    ''' carries a connection id, passing that element as target. Each branch casts target to its
    ''' field's type, so an element whose type differs from its field makes CType throw
    ''' InvalidCastException.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Id 1 is the window itself, so both drag handlers are added to this window through the
        ' cast. Dragging over the window reaches MainUI_DragEnter, and dropping reaches
        ' MainUI_Drop.
        If (connectionId = 1) Then
            AddHandler CType(target,WindowMain).DragEnter, New System.Windows.DragEventHandler(AddressOf Me.MainUI_DragEnter)
            AddHandler CType(target,WindowMain).Drop, New System.Windows.DragEventHandler(AddressOf Me.MainUI_Drop)
            Return
        End If
        ' Ids 2 and 3 are buttons that only get Click handlers. Neither has a field, so code
        ' reaches them only as the sender of those handlers.
        If (connectionId = 2) Then
            AddHandler CType(target,System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.Button_open_Click)
            Return
        End If
        If (connectionId = 3) Then
            AddHandler CType(target,System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.Button_AddImage_Click)
            Return
        End If
        If (connectionId = 4) Then
            Me.MyTextad = CType(target,Photo_Sysatec.MyTextad)
            Return
        End If
        ' Id 5 is the image list. Id 6 belongs to an element inside a template, so it arrives
        ' through the style connector below and never here.
        If (connectionId = 5) Then
            Me.ListBox_ImageList = CType(target,System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.GridSplitterImageList = CType(target,System.Windows.Controls.GridSplitter)
            Return
        End If
        If (connectionId = 8) Then
            Me.G_image = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 9) Then
            Me.Grid_Image = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 10) Then
            Me.Grid_ImageColumn_source = CType(target,System.Windows.Controls.ColumnDefinition)
            Return
        End If
        If (connectionId = 11) Then
            Me.Grid_ImageColumn_output = CType(target,System.Windows.Controls.ColumnDefinition)
            Return
        End If
        If (connectionId = 12) Then
            Me.Border_Source = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 13) Then
            Me.Image_source = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 14) Then
            Me.Image_ShowLight = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 15) Then
            Me.TextBlock_ImageSource = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 16) Then
            Me.GridSplitterImageSource = CType(target,System.Windows.Controls.GridSplitter)
            Return
        End If
        If (connectionId = 17) Then
            Me.Grid_ImageOutput = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 18) Then
            Me.Border_Output = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 19) Then
            Me.Image_output = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 20) Then
            Me.TextBlock_ImageOutput = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 21) Then
            Me.Grid_HelpOpen = CType(target,System.Windows.Controls.DockPanel)
            Return
        End If
        If (connectionId = 22) Then
            Me.TextBlock_HelpOpen = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 23) Then
            Me.DockImageInfo = CType(target,System.Windows.Controls.DockPanel)
            Return
        End If
        If (connectionId = 24) Then
            Me.gridInfo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 25) Then
            Me.ImageBar = CType(target,Photo_Sysatec.UserControlImageBar)
            Return
        End If
        If (connectionId = 26) Then
            Me.Button_Zoomout = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 27) Then
            Me.Slider_zoom = CType(target,System.Windows.Controls.Slider)
            Return
        End If
        If (connectionId = 28) Then
            Me.Button_Zoomin = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 29) Then
            Me.ButtonAutoSize = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 30) Then
            Me.ButtonRotateL = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 31) Then
            Me.ButtonRotateR = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 32) Then
            Me.ButtonCrop = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' Id 33 stores a CheckBox into ButtonShowLight, so that field must be typed CheckBox or
        ' one of its bases despite its name.
        If (connectionId = 33) Then
            Me.ButtonShowLight = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 34) Then
            Me.CheckBox_ImageInfo = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 35) Then
            Me.Grid_ctrl = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 36) Then
            Me.TextBlock_ResizeText = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 37) Then
            Me.Slider_ImageSize = CType(target,System.Windows.Controls.Slider)
            Return
        End If
        If (connectionId = 38) Then
            Me.Label_ImageSize2 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 39) Then
            Me.Label_ImageSize1 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 40) Then
            Me.Label_ColorStyle = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 41) Then
            Me.ListBox_ColorStyle = CType(target,System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 42) Then
            Me.Label_StyleValue = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 43) Then
            Me.EffectLevel = CType(target,Photo_Sysatec.UC_EffectLevel)
            Return
        End If
        If (connectionId = 44) Then
            Me.Label_StyleValue1 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 45) Then
            Me.Label_StyleValue2 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 46) Then
            Me.Label_StyleValue3 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 47) Then
            Me.Label_Light = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 48) Then
            Me.Slider_Light = CType(target,System.Windows.Controls.Slider)
            Return
        End If
        If (connectionId = 49) Then
            Me.Label_Light2 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 50) Then
            Me.Label_Light1 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 51) Then
            Me.Label_WhiteBalance = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 52) Then
            Me.Slider_WhiteBalance = CType(target,System.Windows.Controls.Slider)
            Return
        End If
        If (connectionId = 53) Then
            Me.Label_WhiteBalance2 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 54) Then
            Me.Label_WhiteBalance1 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 55) Then
            Me.grid2 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 56) Then
            Me.Button_Apply = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 57) Then
            Me.Button_ApplyAll = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 58) Then
            Me.Button_compare = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' The DockPanel cast here is what ties Grid_HelpApply's declared type to its element in
        ' the markup.
        If (connectionId = 59) Then
            Me.Grid_HelpApply = CType(target,System.Windows.Controls.DockPanel)
            Return
        End If
        If (connectionId = 60) Then
            Me.rectangle = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 61) Then
            Me.TextBlock_HelpApply = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 62) Then
            Me.MsgGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 63) Then
            Me.grid1 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 64) Then
            Me.ViewBox_Progress = CType(target,System.Windows.Controls.Viewbox)
            Return
        End If
        If (connectionId = 65) Then
            Me.Path_Progress1 = CType(target,System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 66) Then
            Me.Path_Progress2 = CType(target,System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 67) Then
            Me.textBlock_ProgressTitle = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 68) Then
            Me.ProgressBar1 = CType(target,System.Windows.Controls.ProgressBar)
            Return
        End If
        If (connectionId = 69) Then
            Me.Button_Stop = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' Every branch above returns, so only an id that matched none of them reaches this line,
        ' which then marks the content as loaded.
        Me._contentLoaded = true
    End Sub

    ''' <summary>
    ''' Called for elements created from a template or style, once per created instance, so the same
    ''' id can arrive many times, for example once for each list item's delete button.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Sub System_Windows_Markup_IStyleConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IStyleConnector.Connect
        ' Each delete button built from the template gets ImageList_Del on Click.
        ' T_Image.ImageIndex is bound to that button's Tag, so the Tag carries the item's position
        ' to the handler. Any other id is ignored.
        If (connectionId = 6) Then
            AddHandler CType(target,System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ImageList_Del)
        End If
    End Sub
End Class
