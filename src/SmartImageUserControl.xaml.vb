' Shows a target image and lets the user replace it with a cropped picture taken from the
' clipboard or from a file loaded through the dashboard. Images pass through fixed files in the
' working directory: pasted images are saved to ClipSourceTemp.jpg, which the cropper loads with a
' rubberband the size of TargetWidth by TargetHeight. When the cropper raises CropResult,
' ClipResultTemp.jpg becomes the shown image. The visibility of the dashboard, target image and
' cropper is switched so only one editing stage is shown at a time.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports SmartImage.ImageTools
Imports System.IO
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Shapes

Public Class SmartImageUserControl
    Public cmMain As ContextMenu
    Public cmMainRoutedEventHandler As RoutedEventHandler
    Private ImgUrl As String = String.Empty

    ''' <summary>
    ''' Both size properties default to 200.0, and the callback copies each new value onto
    ''' TargetImage. Because WPF does not call it for the default, TargetImage keeps its markup size
    ''' until the property is set.
    ''' </summary>
    Public Shared TargetHeightProperty As DependencyProperty = DependencyProperty.Register("TargetHeight", GetType(Double), GetType(SmartImageUserControl), New UIPropertyMetadata(200.0, New PropertyChangedCallback(AddressOf OnTargetHeightPropertyChanged)))
    Public Property TargetHeight As Double
        Get
            Return CDbl(GetValue(TargetHeightProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(TargetHeightProperty, value)
        End Set
    End Property
    Private Shared Sub OnTargetHeightPropertyChanged(ByVal d As DependencyObject, ByVal args As DependencyPropertyChangedEventArgs)
        Dim myControl As SmartImageUserControl = CType(d, SmartImageUserControl)
        myControl.TargetImage.Height = CDbl(args.NewValue)
    End Sub

    Public Shared TargetWidthProperty As DependencyProperty = DependencyProperty.Register("TargetWidth", GetType(Double), GetType(SmartImageUserControl), New UIPropertyMetadata(200.0, New PropertyChangedCallback(AddressOf OnTargetWidthPropertyChanged)))
    Public Property TargetWidth As Double
        Get
            Return CDbl(GetValue(TargetWidthProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(TargetWidthProperty, value)
        End Set
    End Property
    Private Shared Sub OnTargetWidthPropertyChanged(ByVal d As DependencyObject, ByVal args As DependencyPropertyChangedEventArgs)
        Dim myControl As SmartImageUserControl = CType(d, SmartImageUserControl)
        myControl.TargetImage.Width = CDbl(args.NewValue)
    End Sub


    Private _BmpImage As BitmapImage
    ''' <summary>
    ''' The setter stores the field first, then reads it back through the getter to update
    ''' TargetImage.Source.
    ''' </summary>
    Public Property BmpImage As BitmapImage
        Get
            Return _BmpImage
        End Get
        Set(ByVal value As BitmapImage)
            _BmpImage = value
            Me.TargetImage.Source = Me.BmpImage
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' Binding the control to itself lets markup bindings reach properties such as TargetWidth.
        Me.DataContext = Me
        ' A placeholder texture from the SmartImage assembly's resources is shown until a cropped
        ' image replaces it.
        Me.TargetImage.Source = New BitmapImage(New Uri("pack://application:,,,/SmartImage;component/Resources/backgroundtexture.png"))


    End Sub
    ''' <summary>
    ''' A fresh menu is built on every right-click. One handler on the ContextMenu catches
    ''' MenuItem.ClickEvent bubbling up from all three items.
    ''' </summary>
    Private Sub createMainPopUpMenu()
        cmMain = New ContextMenu()
        ' Create some command menu items with handlers.
        Dim dashboardMenuItem As New MenuItem
        dashboardMenuItem.Header = "Dashboard"
        Dim cancelMenuItem As New MenuItem
        cancelMenuItem.Header = "Cancel"
        Dim pasteMenuItem As New MenuItem
        pasteMenuItem.Header = "Paste"
        cmMain.Items.Add(cancelMenuItem)
        cmMain.Items.Add(dashboardMenuItem)
        cmMain.Items.Add(pasteMenuItem)
        cmMainRoutedEventHandler = New RoutedEventHandler(AddressOf MainPopUpOnClick)
        cmMain.AddHandler(MenuItem.ClickEvent, cmMainRoutedEventHandler)
        Me.ContextMenu = cmMain
    End Sub
    Private Sub MainPopUpOnClick(ByVal sender As Object, ByVal args As RoutedEventArgs)
        ' The action is chosen by header text, so a renamed header also needs its Case changed.
        Dim mi As MenuItem = TryCast(args.Source, MenuItem)
        Select Case mi.Header.ToString
            Case "Dashboard"
                Me.Dashboard.Visibility = Windows.Visibility.Visible
            Case "Paste"
                CreateSourceFileFromClipboard()
            Case "Cancel"
                Exit Sub
        End Select

    End Sub
    Private Sub CreateSourceFileFromClipboard()
        ' The image is saved under a relative name, so it lands in the current working directory,
        ' where CreateDragableImageFromFile reads it back.
        If Not ImageTools.ImageFromClipboardDib Is Nothing Then
            Dim myImageTools As New ImageTools
            myImageTools.SaveJpgImage(ImageTools.ImageFromClipboardDib, "ClipSourceTemp.jpg")
            Me.CreateDragableImageFromFile()
        Else
            MessageBox.Show("Clipboard does not conatain an image")
        End If

    End Sub
    Private Sub CreateDragableImageFromFile()
        Me.ImageCropper.Image = ImageTools.GetBitmapImage("ClipSourceTemp.jpg")
        ' The rubberband starts at the target's size, so the crop matches the area the image will
        ' fill.
        Dim MyRec As New Rectangle
        MyRec.Width = Me.TargetWidth
        MyRec.Height = Me.TargetHeight
        Me.ImageCropper.CreateRubberband(MyRec)
        Me.Dashboard.Visibility = Windows.Visibility.Collapsed
        Me.TargetImage.Visibility = Windows.Visibility.Collapsed
        Me.ImageCropper.Visibility = Windows.Visibility.Visible
    End Sub
    Private Sub TargetImage_PreviewMouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles TargetImage.PreviewMouseRightButtonDown
        ' The menu is assigned on the preview press, before the button is released and WPF opens
        ' the context menu.
        createMainPopUpMenu()

    End Sub
    Private Sub ImageCropper_CropResult(sender As Object, e As RoutedEventArgs) Handles ImageCropper.CropResult
        ' The cropper image is cleared and the earlier visibility restored, ending the cropping
        ' stage.
        Me.TargetImage.Source = ImageTools.GetBitmapImage("ClipResultTemp.jpg")
        Me.ImageCropper.Image = Nothing
        Me.Dashboard.Visibility = Windows.Visibility.Visible
        Me.TargetImage.Visibility = Windows.Visibility.Visible
        Me.ImageCropper.Visibility = Windows.Visibility.Collapsed

    End Sub

    Private Sub Dashboard_FileLoaded(sender As Object, e As RoutedEventArgs) Handles Dashboard.FileLoaded
        ' The cropper is loaded from ClipSourceTemp.jpg here too.
        Me.CreateDragableImageFromFile()
    End Sub

    Private Sub Dashboard_MetaDataChanged(sender As Object, e As RoutedEventArgs) Handles Dashboard.MetaDataChanged
        ' FileInfo resolves the relative name against the current directory, giving the full path
        ' that ExifTools opens.
        Dim myNewImage As New System.IO.FileInfo("ClipResultTemp.jpg")
        Me.ImgUrl = myNewImage.FullName
        Dim myExif As New ExifTools(Me.ImgUrl)
        ImageTextBlock.Text = "Image courtesy of " & myExif.Copyright
        myExif.Dispose()
    End Sub


End Class
