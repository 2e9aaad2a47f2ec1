' Loads image files into a list, previews the selected one with a one-line EXIF summary, and lets
' the user rotate, crop and zoom it, then apply a colour style to it or to every image and view
' the result. Files come in through the open dialog or drag and drop and pass through
' OpenFileNames into ImageList. Selecting an item runs ChangeImage, which shows the source, its
' info and its output, and ShowFrame then lays out the columns. Apply runs on the UI thread, while
' Apply all runs on a BackgroundWorker over a snapshot of the list. The storyboard pair signals
' that a new style choice has not been applied yet: the first starts on a style change, and the
' second plays whenever that state is cleared.
Imports Photo_Sysatec.DalleRoFunction.PhotoBon
Imports System.IO
Imports System.Security.Cryptography
Imports Photo_Sysatec.DalleRoFunction.PhotoBon.mySetting
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports System.Windows.Media.Media3D

Partial Public Class WindowMain
    Inherits System.Windows.Window

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below can attach to these controls.
    ''' </summary>
    Friend WithEvents ListBox_ImageList As System.Windows.Controls.ListBox
    Friend WithEvents ButtonShowLight As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' Holds ResizeList, which GetImageResizeCount counts against and GetApplySetting indexes with
    ''' the size slider's value.
    ''' </summary>
    Dim MySetting As DalleRoFunction.PhotoBon.mySetting

    ''' <summary>
    ''' Bound as the list box's ItemsSource, so adding, removing and clearing here updates the
    ''' visible list. Each item's ImageIndex is kept equal to its position.
    ''' </summary>
    Dim ImageList As DalleRoFunction.PhotoBon.T_ImageList

    ''' <summary>
    ''' Both come from the window resources in New. The first is begun as controllable, so Stop(Me)
    ''' can halt it later.
    ''' </summary>
    Dim myStoryboardNeedApply As Storyboard
    Dim myStoryboardNeedApplyStop As Storyboard

    ''' <summary>
    ''' Kept open after OpenSourceImageForUI returns, because the BitmapImage reads from it. It is
    ''' closed only when another source is opened or the view is cleared.
    ''' </summary>
    Dim imageStreamSource As FileStream

    ''' <summary>
    ''' While True, a shown output has its source beside it.
    ''' </summary>
    Dim ShowCompare As Boolean

    ''' <summary>
    ''' Progress reporting and cancellation are switched on because Apply all uses ReportProgress
    ''' for its counter and CancelAsync for the Stop button.
    ''' </summary>
    Dim WithEvents ApplyAllWorker As New System.ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}

    ''' <summary>
    ''' Serves both as the dialog filter, after each "." becomes "*.", and as the list that file
    ''' extensions are tested against with a lowercase substring match.
    ''' </summary>
    Private Const ImageType As String = ".jpg;.jpeg;.bmp;.png;.gif;.tif;.tiff;.wdp"

    ''' <summary>
    ''' InitializeComponent must run first so the controls exist before the fields below wire to
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MySetting = New DalleRoFunction.PhotoBon.mySetting
        ImageList = New DalleRoFunction.PhotoBon.T_ImageList
        ListBox_ImageList.ItemsSource = ImageList
        ' These are looked up only after InitializeComponent, so style-selection events raised
        ' while the XAML loads see them as Nothing.
        myStoryboardNeedApply = FindResource("myStoryboardNeedApply")
        myStoryboardNeedApplyStop = FindResource("myStoryboardNeedApplyStop")
        ' No source is set yet, so this shows the open-help panel and hides the output column.
        ShowFrame()
    End Sub
    '=============================================================================================================================================================================
    '=============================================================================================================================================================================

    Private Function GetImageMetadata(ByVal metadata As System.Windows.Media.Imaging.BitmapMetadata) As String
        ' Builds one line of "    label value" pieces, appended in a fixed order. A Nothing
        ' metadata object gives an empty string.
        GetImageMetadata = ""
        If Not metadata Is Nothing Then
            Dim getData As String
            ' Each Try group guards its own fields. If any read or conversion throws, the rest of
            ' that group is skipped, but later groups still run.
            Try
                '标题
                getData = metadata.Title
                ' In VB a String compares equal to Nothing when it is empty too, so an empty Title
                ' also falls back to the raw query. If both are empty, nothing is appended.
                If getData = Nothing Then getData = metadata.GetQuery("/app1/ifd/{ushort=40091}")
                If Not getData = Nothing Then GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_Title & getData.Trim
                'EXIF: 图像拍摄日期(yyyy / MM/ dd HH:mm:ss.ss)
                getData = metadata.DateTaken
                If getData = Nothing Then
                    ' The raw value is used only when DateTaken gave nothing. It is read as
                    ' fixed-position text: four year digits, then month, day, hour, minute and
                    ' second at offsets 5, 8, 11, 14 and 17.
                    getData = metadata.GetQuery("/app1/ifd/exif/subifd:{uint=36867}")
                    If Not getData = Nothing Then
                        ' If the text is shorter or not numeric, the inner Catch leaves getData as
                        ' the raw string, and that raw string is shown instead.
                        Try
                            Dim D As New DateTime(Integer.Parse(getData.Substring(0, 4)),
                                                Integer.Parse(getData.Substring(5, 2)),
                                                Integer.Parse(getData.Substring(8, 2)),
                                                Integer.Parse(getData.Substring(11, 2)),
                                                Integer.Parse(getData.Substring(14, 2)),
                                                Integer.Parse(getData.Substring(17, 2)))
                            ' The value is reformatted with the current culture's default DateTime
                            ' format.
                            getData = D.ToString
                        Catch ex As Exception

                        End Try
                    End If
                End If
                If Not getData = Nothing Then GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_DateImageTaken & getData.Trim
                '制造厂商
                getData = metadata.CameraManufacturer
                If getData = Nothing Then getData = metadata.GetQuery("/app1/ifd/exif:{uint=271}")
                If Not getData = Nothing Then GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_CameraManufacturer & getData.Trim
                '型号
                getData = metadata.CameraModel
                If getData = Nothing Then getData = metadata.GetQuery("/app1/ifd/exif:{uint=272}")
                If Not getData = Nothing Then GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_CameraModel & getData.Trim
            Catch ex As Exception
            End Try


            'EXIF: 拍摄程式模式
            Try
                ' The stored number is matched as text, so the query result is converted to String
                ' first. Any value outside 0 to 8 shows as Unknown.
                getData = metadata.GetQuery("/app1/ifd/exif/{ushort=34850}")
                If getData <> Nothing Then
                    Select Case getData
                        Case "0" : getData = My.Resources.UI_Text.EXIF_ProgramMode_Default
                        Case "1" : getData = My.Resources.UI_Text.EXIF_Manual
                        Case "2" : getData = My.Resources.UI_Text.EXIF_ProgramMode_2_NormalProgram
                        Case "3" : getData = My.Resources.UI_Text.EXIF_ProgramMode_3_AperturePriority
                        Case "4" : getData = My.Resources.UI_Text.EXIF_ProgramMode_4_ShutterPriority
                        Case "5" : getData = My.Resources.UI_Text.EXIF_ProgramMode_CreativeProgram
                        Case "6" : getData = My.Resources.UI_Text.EXIF_ProgramMode_ActionProgram
                        Case "7" : getData = My.Resources.UI_Text.EXIF_ProgramMode_PortraitMode
                        Case "8" : getData = My.Resources.UI_Text.EXIF_ProgramMode_LandscapeMode
                        Case Else : getData = My.Resources.UI_Text.EXIF_Unknown
                    End Select
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_ProgramMode & getData.Trim
                End If
                '快门速度
                getData = EXIF_TYPE_5_String(metadata.GetQuery("/app1/ifd/exif/{ushort=33434}"))
                ' The exposure time comes from EXIF_TYPE_5_String, so fast shutters read as
                ' "1/250" and slow ones as plain seconds.
                If getData <> Nothing Then GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_ExposureTime & getData.Trim
                '光圈值
                getData = EXIF_TYPE_5_Decimal(metadata.GetQuery("/app1/ifd/exif/{ushort=33437}"))
                ' The F-number ratio is shown as a decimal after an "F", for example 28/10 gives
                ' "F2.8".
                If getData <> Nothing Then GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_FNumber & "F" & getData
            Catch ex As Exception

            End Try

            '曝光补偿
            Try
                ' The bias is a signed ratio. Strings.Left keeps five characters, so -1/3
                ' (-0.333…) shows as "-0.33EV".
                getData = EXIF_TYPE_10_Decimal(metadata.GetQuery("/app1/ifd/exif/{ushort=37380}"))
                If getData <> Nothing Then
                    ' Only an exact zero gets the "±" prefix, giving "±0EV". All other values keep
                    ' the sign the division produced.
                    If getData = "0" Then
                        getData = "±" & Strings.Left(getData, 5) & "EV"
                    Else
                        getData = Strings.Left(getData, 5) & "EV"
                    End If
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_ExposureBias & getData.Trim
                End If

                '镜头焦距
                getData = EXIF_TYPE_5_Decimal(metadata.GetQuery("/app1/ifd/exif/{ushort=37386}"))
                ' The focal length is also cut to five characters, so 50/1 shows "50mm" and 183/10
                ' shows "18.3mm".
                If getData <> Nothing Then GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_FocalLength & Strings.Left(getData, 5) & "mm"

                '光源
                '=======================
                ',值,说明
                ',0,未知
                ',1,日光
                ',2,荧光 Fluorescent
                ',3,钨光（白炽灯）Tungsten (Incandescent)
                ',4,闪光
                ',9,晴天
                ',10,阴天
                ',11,色影/阴影
                ',12,日光荧光灯（D 5700 - 7100K）
                ',13,日白色荧光灯（N 4600 - 5400K）
                ',14,冷白色荧光灯（W 3900 - 4500K）
                ',15,白色荧光灯（WW 3200 - 3700K）
                ',17,标准光源 A
                ',18,标准光源 B
                ',19,标准光源 C
                ',20,D55
                ',21,D65
                ',22,D75
                ',23,D50
                ',24,ISO 钨丝灯
                ',CA255,其他光源
                ',TagTypeNComment
                ',37384SHORT1光源："0" = Unknown "1" = Daylight "2" = Fluorescent "3" = Tungsten "4" = Flash "9" = Fine Weather "10" = Cloudy "11" = Shade "12" = Daylight Fluorescent "13" = DayWhite Fluorescent "14" = Cool White Fluorescent "15" = White Fluorescent "17" = Standard Light A "18" = Standard Light B "19" = Standard Light C "20" = D55 "21" = D65 "22" = D75 "23" = D50 "24" = ISO Studio Tungsten "255" = Other
                '========================
                getData = metadata.GetQuery("/app1/ifd/exif/{ushort=37384}")
                ' Codes 12 to 15 show only the upper bound of the temperature range listed in the
                ' table above, and the standard lights 17 to 19 get their letter appended.
                If getData <> Nothing Then
                    Select Case getData
                        Case "1" : getData = My.Resources.UI_Text.EXIF_LightSource_Daylight
                        Case "2" : getData = My.Resources.UI_Text.EXIF_LightSource_Fluorescent
                        Case "3" : getData = My.Resources.UI_Text.EXIF_LightSource_Tungsten
                        Case "4" : getData = My.Resources.UI_Text.EXIF_LightSource_Flash
                        Case "9" : getData = My.Resources.UI_Text.EXIF_LightSource_FineWeather
                        Case "10" : getData = My.Resources.UI_Text.EXIF_LightSource_CloudyWeather
                        Case "11" : getData = My.Resources.UI_Text.EXIF_LightSource_Shade
                        Case "12" : getData = "7100K"
                        Case "13" : getData = "5400K"
                        Case "14" : getData = "4500K"
                        Case "15" : getData = "3700K"
                        Case "17" : getData = My.Resources.UI_Text.EXIF_LightSource_StandardLight & "A"
                        Case "18" : getData = My.Resources.UI_Text.EXIF_LightSource_StandardLight & "B"
                        Case "19" : getData = My.Resources.UI_Text.EXIF_LightSource_StandardLight & "C"
                        Case "20" : getData = "D55"
                        Case "21" : getData = "D65"
                        Case "22" : getData = "D75"
                        Case "23" : getData = "D50"
                        Case "255" : getData = My.Resources.UI_Text.EXIF_Other
                        Case Else : getData = My.Resources.UI_Text.EXIF_Unknown
                    End Select
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_LightSource & getData.Trim
                End If

            Catch ex As Exception

            End Try

            'EXIF: 闪光灯 (FlashMode)
            ',值,说明
            ',00 00 生式,没有闪光灯
            ',00 01 生式,不闪光
            ',00 05 生式,不閃光,未探測到閃光
            ',00 07 生式,不閃光,探測到閃光
            ',00 08 生式,不閃光,On
            ',00 09 生式,閃光,Compulsory Flash Firing
            ',00 0D 生式,閃光,Compulsory Flash Firing 未探測到閃光
            ',00 0F 生式,閃光,Compulsory Flash Firing 探測到閃光
            ',00 10 生式,不閃光,Compulsory閃光燈 Suppression
            ',00 18 生式,不閃光,Auto
            ',00 19 生式,閃光,Auto
            ',00 1D 生式,閃光,Auto 未探測到閃光
            ',00 1F 生式,閃光,Auto 探測到閃光
            ',00 20 生式,No flash function
            ',00 30 生式,Off,No flash function
            ',00 41 生式,Flash, Red-eye reduction
            ',00 45 生式,Flash, Red-eye reduction, Return not detected
            ',00 47 生式,Flash, Red-eye reduction, Return detected
            ',00 49 生式,Flash, Compulsory Flash Firing, Red-eye reduction
            ',00 4D 生式,Flash, Compulsory Flash Firing, Red-eye reduction, 未探測到閃光
            ',00 4F 生式,Flash, Compulsory Flash Firing, Red-eye reduction, 探測到閃光
            ',00 50 生式,Off, Red-eye reduction
            ',00 58 生式,Auto, Red-eye reduction
            ',00 59 生式,Flash, Auto, Red-eye reduction
            ',00 5D 生式,Flash, Auto, Red-eye reduction, 未探測到閃光
            ',00 5F 生式,Flash, Auto, Red-eye reduction, 探測到閃光
            ',TagTypeMemo
            ',37385SHORTFlash：
            ',D0 = 0 : flash did not fire
            ',D0 = 1 : flash fired
            ',D2 = 0 : strobe return light not detected
            ',D2 = 1 : strobe return light detected
            ',D4-3 = 0 : unknown
            ',D4-3 = 1 : compulsory flash firing
            ',D4-3 = 2 : compulsory flash suppression
            ',D4-3 = 3 : auto mode
            ',D5 = 0 : flash function present
            ',D5 = 1 : no flash function
            ',D6 = 0 : no red-eye reduction mode or unknown
            ',D6 = 1 : red-eye reduction mode
            Try
                Dim flash As Short
                ' The query result is converted to Short. A missing tag (Nothing) becomes 0, and
                ' so does the "no flash" code.
                flash = metadata.GetQuery("/app1/ifd/exif/{ushort=37385}")
                ' A zero value is skipped entirely, so a camera with no flash adds nothing to the
                ' line.
                If flash <> 0 Then
                    getData = ""
                    ' Bit 0 set means the flash fired. For example, 0x19 (auto, fired) leads to
                    ' the "auto" text followed by the "fired" text.
                    If flash Mod 2 = 1 Then
                        ' Bits 3 to 4 give the mode. Only compulsory (1) and auto (3) add a prefix
                        ' when the flash fired.
                        Select Case ((flash >> 3) Mod 4)
                            Case 1 : getData = My.Resources.UI_Text.EXIF_FlashMode_CompulsoryFiring
                            Case 3 : getData = My.Resources.UI_Text.EXIF_Auto
                        End Select
                        getData &= My.Resources.UI_Text.EXIF_FlashMode_FlashFired
                        ' Bits 1 to 2 hold the return-light state. Value 2 appends one text and 3
                        ' another, while 0 and 1 append nothing.
                        Select Case ((flash >> 1) Mod 4)
                            Case 2 : getData &= "," & My.Resources.UI_Text.EXIF_FlashMode_NoTTL
                            Case 3 : getData &= "," & My.Resources.UI_Text.EXIF_FlashMode_TTL
                        End Select
                        ' Bit 6 marks red-eye reduction, for example 0x59 adds it after the auto
                        ' and fired texts.
                        If ((flash >> 6) Mod 2) = 1 Then
                            getData &= "," & My.Resources.UI_Text.EXIF_FlashMode_RedEye
                        End If
                    Else
                        ' When the flash did not fire, only auto (3) and compulsory suppression
                        ' (2) add a prefix before the "did not fire" text.
                        Select Case ((flash >> 3) Mod 4)
                            Case 3 : getData = My.Resources.UI_Text.EXIF_Auto
                            Case 2 : getData = My.Resources.UI_Text.EXIF_FlashMode_CompulsorySuppression
                        End Select
                        getData &= My.Resources.UI_Text.EXIF_FlashMode_FlashDidNotFire
                    End If
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_FlashMode & getData.Trim
                End If
            Catch ex As Exception

            End Try

            'EXIF: 测光方式(MeteringMode)
            '=======================================
            ',值,说明
            ',0,Unknown
            ',1,Average 平均
            ',2,CenterWeightedAverage 中央重点平均测光
            ',3,Spot 点测光/局部测光
            ',4,MultiSpot 多点测光
            ',5,Multisegment 矩陣/評价测光 (日本尼康 Nikon稱作3D彩色矩阵测光)
            ',6,Partial局部测光
            '=======================================
            '=======================================
            '值,说明
            'Center weighted average 中央重点平均测光
            'Spot 点测光/局部测光
            'MultiSpot 多点测光
            'Multisegment 矩陣/評价测光 (日本尼康 Nikon稱作3D彩色矩陣测光)
            'Partial 局部测光
            '=======================================
            Try
                ' Both 0 and 255 read as Unknown here. Any other value not listed reads as Other.
                getData = metadata.GetQuery("/app1/ifd/exif/{ushort=37383}")
                If getData <> Nothing Then
                    Select Case getData
                        Case "0" : getData = My.Resources.UI_Text.EXIF_Unknown
                        Case "1" : getData = My.Resources.UI_Text.EXIF_MeteringMode_Average
                        Case "2" : getData = My.Resources.UI_Text.EXIF_MeteringMode_CenterWeightedAverage
                        Case "3" : getData = My.Resources.UI_Text.EXIF_MeteringMode_Spot
                        Case "4" : getData = My.Resources.UI_Text.EXIF_MeteringMode_MultiSpot
                        Case "5" : getData = My.Resources.UI_Text.EXIF_MeteringMode_Pattern
                        Case "6" : getData = My.Resources.UI_Text.EXIF_MeteringMode_Partial
                        Case "255" : getData = My.Resources.UI_Text.EXIF_Unknown
                        Case Else : getData = My.Resources.UI_Text.EXIF_Other
                    End Select
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_MeteringMode & getData.Trim
                End If
            Catch ex As Exception
            End Try
            'EXIF: ISO
            '=====================================================================================================
            'ISO 2 ISO_0.3125 4 ISO_0.625 8 ISO_1.25 16 ISO_2.5 32 ISO_5 64 ISO_10 100 125 160 200 250 320 400 500 640 800 1000 1250 1600 2000 2500 3200 4000 5000 6400 
            '=====================================================================================================
            Try
                ' The raw number is prefixed with "ISO-", so 400 shows as "ISO-400".
                getData = metadata.GetQuery("/app1/ifd/exif/{ushort=34855}")
                If getData <> Nothing Then
                    getData = "ISO-" & getData
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_IsoSpeed & getData.Trim
                End If
            Catch ex As Exception

            End Try

            '对比度
            Try
                ' Contrast, saturation and white balance below follow the same pattern: a small
                ' code mapped to a label, with any other value shown as Unknown.
                getData = metadata.GetQuery("/app1/ifd/exif/{ushort=41992}")
                If getData <> Nothing Then
                    Select Case getData
                        Case "0" : getData = My.Resources.UI_Text.EXIF_normal
                        Case "1" : getData = My.Resources.UI_Text.EXIF_Contrast_Soft
                        Case "2" : getData = My.Resources.UI_Text.EXIF_Contrast_Hard
                        Case Else : getData = My.Resources.UI_Text.EXIF_Unknown
                    End Select
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_Contrast & getData.Trim
                End If
            Catch ex As Exception
            End Try

            '饱和度
            Try
                getData = metadata.GetQuery("/app1/ifd/exif/{ushort=41993}")
                If getData <> Nothing Then
                    Select Case getData
                        Case "0" : getData = My.Resources.UI_Text.EXIF_normal
                        Case "1" : getData = My.Resources.UI_Text.EXIF_Saturation_Low
                        Case "2" : getData = My.Resources.UI_Text.EXIF_Saturation_High
                        Case Else : getData = My.Resources.UI_Text.EXIF_Unknown
                    End Select
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_Saturation & getData.Trim
                End If
            Catch ex As Exception
            End Try

            '白平衡
            Try
                getData = metadata.GetQuery("/app1/ifd/exif/{ushort=41987}")
                If getData <> Nothing Then
                    Select Case getData
                        Case "0" : getData = My.Resources.UI_Text.EXIF_Auto
                        Case "1" : getData = My.Resources.UI_Text.EXIF_Manual
                        Case Else : getData = My.Resources.UI_Text.EXIF_Unknown
                    End Select
                    GetImageMetadata &= "    " & My.Resources.UI_Text.EXIF_WhiteBalance & getData.Trim
                End If
            Catch ex As Exception
            End Try

        End If
    End Function
    ''' <summary>
    ''' The eight bytes hold two Int32 values: the numerator in the low four and the denominator in
    ''' the next four, on a little-endian machine. A missing tag arrives as 0 and returns Nothing.
    ''' </summary>
    Private Function EXIF_TYPE_10_Decimal(ByVal value As Long) As String
        Try
            If value = Nothing Then Return Nothing
            ' Integer "/" in VB yields a Double, so for example -1/3 becomes "-0.333333333333333".
            Return (BitConverter.ToInt32(BitConverter.GetBytes(value), 0) / BitConverter.ToInt32(BitConverter.GetBytes(value), 4)).ToString
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The low 32 bits are the numerator and the high 32 bits the denominator. A zero input, such
    ''' as a missing tag, returns Nothing.
    ''' </summary>
    Private Function EXIF_TYPE_5_String(ByVal value As ULong) As String
        If value = Nothing Then Return Nothing
        ' The division is done in Double and then wrapped in a Decimal. A zero denominator makes
        ' that conversion throw, and the caller's Try absorbs it.
        Dim r As New Decimal((value And &HFFFFFFFFL) / ((value And &HFFFFFFFF00000000) >> 32))
        ' Values below one are shown as a reciprocal rounded to a whole number, for example 1/250
        ' → 0.004 → "1/250", and 10/1000 → "1/100".
        If r < 1 Then
            r = 1 / r
            Return "1/" & Convert.ToInt32(r)
        End If
        ' Values of one or more are returned through implicit Decimal-to-String conversion, so 5/2
        ' gives "2.5".
        Return r
    End Function
    ''' <summary>
    ''' Uses the same layout as EXIF_TYPE_5_String but always returns the plain quotient.
    ''' </summary>
    Private Function EXIF_TYPE_5_Decimal(ByVal value As ULong) As String
        If value = Nothing Then Return Nothing
        Return ((value And &HFFFFFFFFL) / ((value And &HFFFFFFFF00000000) >> 32)).ToString
    End Function

    Private Sub Button_open_Click(sender As Object, e As RoutedEventArgs)
        OpenDialog(False)
    End Sub

    Private Sub Button_AddImage_Click(sender As Object, e As RoutedEventArgs)
        OpenDialog(True)
    End Sub

    ''' <summary>
    ''' AddImage decides whether the chosen files join the list or replace it. The main controls
    ''' stay hidden while the dialog is up.
    ''' </summary>
    Private Sub OpenDialog(ByVal AddImage As Boolean)
        HelpOpen_Hide()

        ' Opening files clears any pending "needs apply" signal.
        myStoryboardNeedApply.Stop(Me)
        myStoryboardNeedApplyStop.Begin(Me)

        Main_UI_Hide()
        Dim openFile As New Microsoft.Win32.OpenFileDialog
        openFile.Title = Me.Title & " " & My.Resources.UI_Text.T_Open
        openFile.Multiselect = True
        openFile.RestoreDirectory = True
        ' The filter becomes a label, then "|", then "*.jpg;*.jpeg;…", with every type offered in
        ' one entry.
        openFile.Filter = My.Resources.UI_Text.W_Main_ImageOpen_Filter & "(jpg/jpeg/bmp/png/tif/tiff/gif)|" & ImageType.Replace(".", "*.")
        openFile.FilterIndex = 1
        ' On a cancel, the hidden controls must be restored here, because OpenFileNames is the
        ' path that normally shows them again.
        If openFile.ShowDialog(Me) Then
            OpenFileNames(openFile.FileNames, AddImage)
        Else
            Main_UI_Show()
            ShowFrame()
        End If

    End Sub
    ''' <summary>
    ''' Puts the image files among FileNames into the list, after emptying it unless AddImage, and
    ''' selects the first of them. With no image file among them the list stays as it was.
    ''' </summary>
    Private Sub OpenFileNames(ByVal FileNames() As String, ByVal AddImage As Boolean)
        ' Only names whose lowercase extension occurs in ImageType are kept. The rest of the
        ' dropped or chosen names are ignored.
        Dim Images() As String = FileNames.Where(Function(s) ImageType.Contains(New FileInfo(s).Extension.ToLower)).ToArray
        If Images.Length > 0 Then
            If Not AddImage Then ImageList.Clear()
            ' First is the position of the first new item after the optional clear. For example, a
            ' list of 3 plus 2 added files gets new items at 3 and 4, and item 3 is selected.
            Dim First As Integer = ImageList.Count
            For Each s As String In Images
                ImageList.Add(New T_Image With {.FileName = s, .ImageIndex = ImageList.Count})
            Next
            ' Setting the index raises SelectionChanged, which loads the first new image through
            ' ChangeImage.
            ListBox_ImageList.SelectedIndex = First
        End If
        Main_UI_Show()
        ShowFrame()
    End Sub
    Private Sub HelpOpen_Hide()
        Grid_HelpOpen.Visibility = Visibility.Collapsed
    End Sub
    Private Sub Main_UI_Hide()
        Grid_ctrl.Visibility = Visibility.Hidden
        gridInfo.Visibility = Visibility.Hidden
    End Sub
    Private Sub Main_UI_Show()
        Grid_ctrl.Visibility = Visibility.Visible
        gridInfo.Visibility = Visibility.Visible
    End Sub
    ''' <summary>
    ''' The open-help panel shows while no image is shown. An output shows alone, or with the
    ''' source beside it while comparing; without one the source shows alone.
    ''' </summary>
    Private Sub ShowFrame()
        If Image_source.Source Is Nothing Then
            Grid_HelpOpen.Visibility = Visibility.Visible
        Else
            Grid_HelpOpen.Visibility = Visibility.Collapsed
        End If
        Dim Star As New GridLength(1, GridUnitType.Star)
        ' For example, with an output and compare on, both columns share the width and the
        ' splitter shows. With an output and compare off, the source column drops to zero width.
        Grid_ImageColumn_source.Width = If(Image_output.Source Is Nothing OrElse ShowCompare, Star, New GridLength(0))
        Grid_ImageColumn_output.Width = If(Image_output.Source Is Nothing, New GridLength(0), Star)
        GridSplitterImageSource.Visibility = If(Image_output.Source IsNot Nothing AndAlso ShowCompare, Visibility.Visible, Visibility.Collapsed)
    End Sub
    ''' <summary>
    ''' Counts the ResizeList entries whose W is no larger than the image's longer side. For
    ''' example, a 4000 x 3000 image with presets of 1024, 2048 and 8000 gives 2. ChangeImage uses
    ''' this as the size slider's top.
    ''' </summary>
    Private Function GetImageResizeCount(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer) As Integer
        Dim max As Integer
        If ImageWidth > ImageHeight Then
            max = ImageWidth
        Else
            max = ImageHeight
        End If
        GetImageResizeCount = 0
        For Each s As DalleRoFunction.PhotoBon.mySetting.ResizeSetting In Me.MySetting.ResizeList
            If max >= s.W Then
                GetImageResizeCount += 1
            End If
        Next
    End Function

#Region "图像导入（拖放及文件对话框）"



    ''' <summary>
    ''' Accepts the drag as a move if at least one dropped name has an image extension. Otherwise it
    ''' shows the drop as refused.
    ''' </summary>
    Private Sub MainUI_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim Success As Boolean = False
            Dim files() As String = e.Data.GetData(DataFormats.FileDrop)
            For I = 0 To files.Length - 1
                Dim OldImage As New FileInfo(files(I))
                If ImageType.Contains(OldImage.Extension.ToLower) Then
                    Success = True
                    Exit For
                End If
            Next
            If Success Then
                e.Effects = DragDropEffects.Move
                e.Handled = True
            Else
                e.Effects = DragDropEffects.None
            End If
        End If
    End Sub
    Private Sub MainUI_Drop(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files() As String = e.Data.GetData(DataFormats.FileDrop)
            For Each s As String In files
                Dim OldImage As New FileInfo(s)
                If ImageType.Contains(OldImage.Extension.ToLower) Then
                    e.Handled = True
                    ' Holding only the Ctrl key adds the files to the list. Any other key state
                    ' replaces the list. The full array is passed, and OpenFileNames filters it
                    ' again.
                    OpenFileNames(files, e.KeyStates = DragDropKeyStates.ControlKey)
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same test as the window handler, but this one offers a copy, since drops on the list always
    ''' add.
    ''' </summary>
    Private Sub ListBox_ImageList_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs) Handles ListBox_ImageList.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim Success As Boolean = False
            Dim files() As String = e.Data.GetData(DataFormats.FileDrop)
            For I = 0 To files.Length - 1
                Dim OldImage As New FileInfo(files(I))
                If ImageType.Contains(OldImage.Extension.ToLower) Then
                    Success = True
                    Exit For
                End If
            Next
            If Success Then
                e.Effects = DragDropEffects.Copy
                e.Handled = True
            Else
                e.Effects = DragDropEffects.None
            End If
        End If
    End Sub
    Private Sub ListBox_ImageList_Drop(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs) Handles ListBox_ImageList.Drop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files() As String = e.Data.GetData(DataFormats.FileDrop)
            ' Marked handled before the check, so even a drop with no image in it is not passed on
            ' to the window's drop handler.
            e.Handled = True
            For Each s As String In files
                Dim OldImage As New FileInfo(s)
                If ImageType.Contains(OldImage.Extension.ToLower) Then
                    e.Handled = True
                    OpenFileNames(files, True)
                    Exit For
                End If
            Next
        End If
    End Sub


#End Region

    ''' <summary>
    ''' The button's Tag is read as the item's position.
    ''' </summary>
    Private Sub ImageList_Del(sender As Object, e As RoutedEventArgs)
        Dim ImageDel As Button = sender
        Dim Index As Integer = ImageDel.Tag
        ImageList.RemoveAt(Index)
        ' After the removal, positions shift, so every ImageIndex is renumbered to match its
        ' position again.
        ReGetIndexInImageList()
    End Sub
    Private Sub ReGetIndexInImageList()
        For I = 0 To ImageList.Count - 1
            ImageList(I).ImageIndex = I
        Next
    End Sub
    Private Sub CloseImageInList(ByVal Index As Integer)
        ImageList.RemoveAt(Index)
        ReGetIndexInImageList()
    End Sub


    ''' <summary>
    ''' Closing and clearing the field lets the next OpenSourceImageForUI start from a clean state
    ''' and releases the file for other processes.
    ''' </summary>
    Private Sub imageStreamSource_close()
        If imageStreamSource IsNot Nothing Then
            imageStreamSource.Close()
            imageStreamSource = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Shows the selected image, its info and the range of its sizes. The metadata is read from a
    ''' BitmapFrame of the same file, as a BitmapImage gives none.
    ''' </summary>
    Private Sub ChangeImage()
        Dim Image As T_Image = ListBox_ImageList.SelectedItem
        Try
            Dim Frame As Media.Imaging.BitmapFrame, Info As String
            ' A separate read-only stream is opened only to read size and metadata. It is closed
            ' at the end of the Using, independent of the preview stream.
            Using Stream As New FileStream(Image.FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Frame = Media.Imaging.BitmapFrame.Create(Stream, Media.Imaging.BitmapCreateOptions.None, Media.Imaging.BitmapCacheOption.None)
                Info = Image.Name & "    " & Frame.PixelWidth & " x " & Frame.PixelHeight & GetImageMetadata(Frame.Metadata)
            End Using
            ShowSourceImage(Image)
            DockImageInfo.Children.Clear()
            DockImageInfo.Children.Add(New TextBlock With {.Text = Info, .TextWrapping = TextWrapping.Wrap})
            ' The slider runs from 0 to the count of fitting presets. Setting it to the top makes
            ' each newly selected image start at its original size.
            Slider_ImageSize.Maximum = GetImageResizeCount(Frame.PixelWidth, Frame.PixelHeight)
            Slider_ImageSize.Value = Slider_ImageSize.Maximum
            ShowOutputImage()
        Catch ex As Exception
            ' Any failure, such as an unreadable file or no selected item, clears both previews
            ' and the info instead of propagating.
            ChangeImage_Nothing()
        End Try
    End Sub
    ''' <summary>
    ''' Shows the item's file cropped and turned as the item keeps it, with the light marks over it
    ''' while Show light is checked.
    ''' </summary>
    Private Sub ShowSourceImage(ByVal Image As T_Image)
        ' Each call reopens the file, so a rotation or crop is always applied to the untouched
        ' original rather than to a previous result.
        Image_source.Source = Image.Transform(OpenSourceImageForUI(Image.FileName))
        ' Called directly so the light overlay is rebuilt from the new source when Show light is
        ' on.
        ButtonShowLight_Checked(Nothing, Nothing)
    End Sub
    Private Sub Button_Zoomin_Click(sender As Object, e As RoutedEventArgs) Handles Button_Zoomin.Click
        ' The zoom buttons step the slider by one per click. The slider keeps the value inside its
        ' own range.
        If Image_source.Source IsNot Nothing Then Slider_zoom.Value += 1
    End Sub
    Private Sub Button_Zoomout_Click(sender As Object, e As RoutedEventArgs) Handles Button_Zoomout.Click
        If Image_source.Source IsNot Nothing Then Slider_zoom.Value -= 1
    End Sub
    Private Sub ButtonAutoSize_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAutoSize.Click
        If Image_source.Source IsNot Nothing Then Slider_zoom.Value = 1
    End Sub
    Private Sub ButtonRotate_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRotateL.Click, ButtonRotateR.Click
        If Image_source.Source Is Nothing Then Exit Sub
        Dim Image As T_Image = ListBox_ImageList.SelectedItem
        If sender Is ButtonRotateL Then
            ' Adding 270 is a quarter turn left, kept in 0 to 359. For example, 0 becomes 270 and
            ' 90 becomes 0.
            Image.Rotation = (Image.Rotation + 270) Mod 360
        Else
            Image.Rotation = (Image.Rotation + 90) Mod 360
        End If
        ShowSourceImage(Image)
    End Sub
    ''' <summary>
    ''' Keeps the centred 1/zoom of the kept part in each direction, which is what the zoomed
    ''' preview shows, then goes back to fit.
    ''' </summary>
    Private Sub ButtonCrop_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCrop.Click
        If Image_source.Source Is Nothing OrElse Slider_zoom.Value = 1 Then Exit Sub
        Dim Image As T_Image = ListBox_ImageList.SelectedItem
        Dim Zoom As Double = Slider_zoom.Value, Crop As Rect = Image.Crop
        ' The rectangle shrinks by the zoom factor about its centre. For example, with Crop (0, 0,
        ' 1, 1) at zoom 2 it becomes (0.25, 0.25, 0.5, 0.5), and a second zoom-2 crop gives
        ' (0.375, 0.375, 0.25, 0.25).
        Image.Crop = New Rect(Crop.X + Crop.Width * (1 - 1 / Zoom) / 2, Crop.Y + Crop.Height * (1 - 1 / Zoom) / 2, Crop.Width / Zoom, Crop.Height / Zoom)
        Slider_zoom.Value = 1
        ShowSourceImage(Image)
    End Sub
    Private Sub ButtonShowLight_Checked(sender As Object, e As RoutedEventArgs) Handles ButtonShowLight.Checked, ButtonShowLight.Unchecked
        ' Also runs without a sender from ShowSourceImage. When unchecked, or with no source, the
        ' overlay is only collapsed.
        If ButtonShowLight.IsChecked AndAlso Image_source.Source IsNot Nothing Then
            Image_ShowLight.Source = ShowLight(Image_source.Source)
            Image_ShowLight.Visibility = Visibility.Visible
        Else
            Image_ShowLight.Visibility = Visibility.Collapsed
        End If
    End Sub
    Private Sub ChangeImage_Nothing()
        ' Callers run ShowFrame afterwards, so the help panel returns once the source is gone.
        Image_source.Source = Nothing
        Image_output.Source = Nothing
        imageStreamSource_close()
        DockImageInfo.Children.Clear()
    End Sub
    Private Sub CheckBox_ImageInfo_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox_ImageInfo.Checked, CheckBox_ImageInfo.Unchecked
        If CheckBox_ImageInfo.IsChecked Then
            DockImageInfo.Visibility = Visibility.Visible
        Else
            DockImageInfo.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Function OpenSourceImageForUI(ByVal FileName As String) As System.Windows.Media.Imaging.BitmapImage '打开原始图像
        Dim Image As System.Windows.Media.Imaging.BitmapImage
        imageStreamSource_close()
        ' The previous stream is closed first, so only one preview file is held open at a time.
        imageStreamSource = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        Image = New System.Windows.Media.Imaging.BitmapImage
        Image.BeginInit()
        Image.StreamSource = imageStreamSource
        Image.EndInit()
        Return Image
    End Function
    Private Function OpenOutputImageForUI(ByVal FileName As String, ByVal DpiX As Integer, ByVal DpiY As Integer) As System.Windows.Media.Imaging.BitmapSource
        ' The output file is read as a raw layout: a 4-byte width, a 4-byte height, then Bgra32
        ' pixels row by row.
        Dim fileStream1 As FileStream = New FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
        Try
            Dim intByte(4) As Byte
            fileStream1.Read(intByte, 0, 4)
            ' For example, a 100 x 50 output has 20000 pixel bytes after the 8-byte header.
            Dim PicW As Integer = BitConverter.ToInt32(intByte, 0)
            fileStream1.Read(intByte, 0, 4)
            Dim PicH As Integer = BitConverter.ToInt32(intByte, 0)
            ReDim intByte(fileStream1.Length - 8)
            fileStream1.Read(intByte, 0, intByte.Length)
            ' The stride is four bytes per pixel times the width, matching Bgra32.
            Return Media.Imaging.BitmapSource.Create(PicW, PicH, DpiX, DpiY, System.Windows.Media.PixelFormats.Bgra32, Nothing, intByte, PicW * 4)
        Finally
            fileStream1.Close()
            fileStream1.Dispose()
            fileStream1 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shows the output of the selected image, if it has one.
    ''' </summary>
    Private Sub ShowOutputImage()
        Dim Image As T_Image = ListBox_ImageList.SelectedItem
        If Image Is Nothing OrElse Image.OutputFile Is Nothing Then
            Image_output.Source = Nothing
        Else
            ' The output is always shown at 96 DPI, so its on-screen size follows its pixel count.
            Image_output.Source = OpenOutputImageForUI(Image.OutputFile, 96, 96)
        End If
        ShowFrame()
    End Sub
    ''' <summary>
    ''' The window's values for Apply and Apply all. A size below the slider's top is that preset's
    ''' longer side; the top keeps the original size.
    ''' </summary>
    Private Function GetApplySetting() As T_ApplySetting
        ' The slider value doubles as an index into ResizeList. At the top value, ResizeW is left
        ' unset.
        Dim Size As Integer = Slider_ImageSize.Value
        GetApplySetting = New T_ApplySetting With {.Style = ListBox_ColorStyle.SelectedIndex, .Level = EffectLevel.Level, .Light = Slider_Light.Value, .WhiteBalance = Slider_WhiteBalance.Value}
        If Size < Slider_ImageSize.Maximum Then GetApplySetting.ResizeW = MySetting.ResizeList(Size).W
    End Function
    Private Sub Button_Apply_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apply.Click
        If Image_source.Source Is Nothing Then Exit Sub
        ' Runs synchronously on the UI thread for the selected item only, then reloads that item's
        ' output.
        GetApplySetting().Apply(ListBox_ImageList.SelectedItem)
        ShowOutputImage()
        ' Clears the pending-apply signal that a style change started.
        myStoryboardNeedApply.Stop(Me)
        myStoryboardNeedApplyStop.Begin(Me)
    End Sub
    Private Sub Button_ApplyAll_Click(sender As Object, e As RoutedEventArgs) Handles Button_ApplyAll.Click
        ' A second Apply all is ignored while one is still running.
        If Image_source.Source Is Nothing OrElse ApplyAllWorker.IsBusy Then Exit Sub
        ProgressBar1.Maximum = ImageList.Count
        ProgressBar1.Value = 0
        MsgGrid.Visibility = Visibility.Visible
        ' The list is copied with ToArray, so adding or removing items during the run does not
        ' change which images are processed.
        ApplyAllWorker.RunWorkerAsync(New Object() {GetApplySetting(), ImageList.ToArray})
    End Sub
    ''' <summary>
    ''' Runs on a worker thread and touches no controls. Progress goes through ReportProgress to the
    ''' UI thread.
    ''' </summary>
    Private Sub ApplyAllWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles ApplyAllWorker.DoWork
        Dim Setting As T_ApplySetting = e.Argument(0)
        Dim Images() As T_Image = e.Argument(1)
        For I = 0 To Images.Length - 1
            ' Cancellation is checked only before each image, so after Stop the current image
            ' still finishes.
            If ApplyAllWorker.CancellationPending Then Exit For
            ' The percentage slot carries the zero-based index, and the user state carries the
            ' total.
            ApplyAllWorker.ReportProgress(I, Images.Length)
            Setting.Apply(Images(I))
        Next
    End Sub
    Private Sub ApplyAllWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles ApplyAllWorker.ProgressChanged
        ' For example, the third of five images shows "3 / 5", while the bar is set to 2 out of a
        ' maximum of 5.
        textBlock_ProgressTitle.Text = e.ProgressPercentage + 1 & " / " & e.UserState
        ProgressBar1.Value = e.ProgressPercentage
    End Sub
    Private Sub ApplyAllWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles ApplyAllWorker.RunWorkerCompleted
        MsgGrid.Visibility = Visibility.Collapsed
        ' Refreshes the selected item's output, since the run may have produced a new one for it.
        ShowOutputImage()
    End Sub
    Private Sub Button_Stop_Click(sender As Object, e As RoutedEventArgs) Handles Button_Stop.Click
        ' Only sets the cancellation flag that DoWork checks between images.
        ApplyAllWorker.CancelAsync()
    End Sub
    Private Sub Button_compare_Click(sender As Object, e As RoutedEventArgs) Handles Button_compare.Click
        If Image_source.Source Is Nothing Then Exit Sub
        ' The compare state persists across image changes and only affects layout through
        ' ShowFrame.
        ShowCompare = Not ShowCompare
        ShowFrame()
    End Sub

#Region "软件选项相关函数"


    Private Sub ListBox_ImageList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_ImageList.SelectionChanged
        ' Unchecking raises Unchecked, which collapses the old image's light overlay before the
        ' new image loads.
        ButtonShowLight.IsChecked = False
        ' Switching images drops any pending-apply signal from the previous one.
        myStoryboardNeedApply.Stop(Me)
        myStoryboardNeedApplyStop.Begin(Me)
        If ImageList.Count > 0 Then
            If ListBox_ImageList.SelectedIndex > -1 Then
                ChangeImage()
            Else
                ChangeImage_Nothing()
            End If
        Else
            ChangeImage_Nothing()
        End If
        ShowFrame()
    End Sub


    ''' <summary>
    ''' Also runs inside InitializeComponent, when the XAML selects the first style, before the
    ''' storyboards are there.
    ''' </summary>
    Private Sub ListBox_ColorStyle_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_ColorStyle.SelectionChanged
        ' The Nothing check skips the call made during InitializeComponent. Begin with True makes
        ' the storyboard controllable, which Stop(Me) elsewhere needs in order to halt it.
        If myStoryboardNeedApply IsNot Nothing AndAlso Image_source.Source IsNot Nothing Then myStoryboardNeedApply.Begin(Me, True)
    End Sub

#End Region
End Class
