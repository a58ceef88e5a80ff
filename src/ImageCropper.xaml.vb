Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes

''' <summary>
''' Shows a picture under a crop frame: the picture is dragged, and zoomed, turned and flipped
''' through the ImageMenu that a right click shows; Capture writes the part in the frame.
''' </summary>
Partial Public Class ImageCropper

#Region "Event"

    Public Shared ReadOnly CropResultEvent As RoutedEvent = EventManager.RegisterRoutedEvent("CropResultEvent", RoutingStrategy.Bubble, GetType(CropResultEventHandler), GetType(ImageCropper))

    Public Delegate Sub CropResultEventHandler(sender As Object, e As RoutedEventArgs)

    Public Custom Event CropResult As CropResultEventHandler
        AddHandler(value As CropResultEventHandler)
            Me.AddHandler(CropResultEvent, value)
        End AddHandler
        RemoveHandler(value As CropResultEventHandler)
            Me.RemoveHandler(CropResultEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

#End Region

#Region "Class Property Declarations"

    ''' <summary>
    ''' The picture to crop, shown at 100 %, unturned and unflipped; Nothing clears it.
    ''' </summary>
    Public Property Image As BitmapImage
        Get
            Return m_Image
        End Get
        Set(ByVal value As BitmapImage)
            m_Image = value
            Me.DragImage.Source = value
            If value IsNot Nothing Then
                Me.DragImage.Width = value.PixelWidth
                Me.DragImage.Height = value.PixelHeight
                Canvas.SetLeft(Me.DragImage, -value.PixelWidth / 2)
                Canvas.SetTop(Me.DragImage, -value.PixelHeight / 2)
            End If
            m_FlipX = 1.0
            m_FlipY = 1.0
            Me.ImageRotate.Angle = 0.0
            Me.ImageScale.ScaleX = 1.0
            Me.ImageScale.ScaleY = 1.0
            Me.ImageTranslate.X = 0.0
            Me.ImageTranslate.Y = 0.0
            Me.ImageMenu.Visibility = Windows.Visibility.Collapsed
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Puts the rectangle over the picture as the crop frame, centred; its size is the target
    ''' that 'Reset to target' goes back to.
    ''' </summary>
    Public Sub CreateRubberband(ByVal rect As Rectangle)
        m_Rubberband = rect
        m_TargetWidth = rect.Width
        m_TargetHeight = rect.Height
        m_IsCustomClip = False
        rect.Stroke = Brushes.Red
        rect.StrokeThickness = 1
        Me.FrameLayer.Children.Clear()
        Me.FrameLayer.Children.Add(rect)
        ResetRubberband()
    End Sub

    Private Sub ResetRubberband()
        m_Rubberband.Width = m_TargetWidth
        m_Rubberband.Height = m_TargetHeight
        m_Rubberband.Margin = New Thickness(0)
        m_Rubberband.HorizontalAlignment = Windows.HorizontalAlignment.Center
        m_Rubberband.VerticalAlignment = Windows.VerticalAlignment.Center
    End Sub

#End Region

#Region "Event Handler"

    Private Sub ImageCropper_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseRightButtonUp
        ' Handled, so that no context menu of the host opens as well.
        Me.ImageMenu.Visibility = Windows.Visibility.Visible
        e.Handled = True
    End Sub

    Private Sub ImageLayer_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ImageLayer.MouseLeftButtonDown
        m_DragStart = e.GetPosition(Me.ImageLayer)
        m_DragOffset = New Vector(Me.ImageTranslate.X, Me.ImageTranslate.Y)
        Me.ImageLayer.CaptureMouse()
        If m_IsCustomClip Then
            m_Rubberband.HorizontalAlignment = Windows.HorizontalAlignment.Left
            m_Rubberband.VerticalAlignment = Windows.VerticalAlignment.Top
            ImageLayer_MouseMove(sender, e)
        End If
    End Sub

    Private Sub ImageLayer_MouseMove(sender As Object, e As MouseEventArgs) Handles ImageLayer.MouseMove
        If Not Me.ImageLayer.IsMouseCaptured Then Exit Sub
        Dim position As Point = e.GetPosition(Me.ImageLayer)
        If m_IsCustomClip Then
            ' A custom frame is drawn from where the drag started to the mouse.
            m_Rubberband.Margin = New Thickness(Math.Min(m_DragStart.X, position.X), Math.Min(m_DragStart.Y, position.Y), 0, 0)
            m_Rubberband.Width = Math.Abs(position.X - m_DragStart.X)
            m_Rubberband.Height = Math.Abs(position.Y - m_DragStart.Y)
        Else
            Me.ImageTranslate.X = m_DragOffset.X + position.X - m_DragStart.X
            Me.ImageTranslate.Y = m_DragOffset.Y + position.Y - m_DragStart.Y
        End If
    End Sub

    Private Sub ImageLayer_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles ImageLayer.MouseLeftButtonUp
        Me.ImageLayer.ReleaseMouseCapture()
    End Sub

    ''' <summary>
    ''' The args carry the menu's whole state; a flip flag is a request for one more flip.
    ''' </summary>
    Private Sub ImageMenu_SelectionChanged(sender As Object, e As ImageMenuArgs) Handles ImageMenu.SelectionChanged
        If e.IsFlipHorizontal Then m_FlipX = -m_FlipX
        If e.IsFlipVertical Then m_FlipY = -m_FlipY
        Me.ImageScale.ScaleX = e.ZoomFactor * m_FlipX
        Me.ImageScale.ScaleY = e.ZoomFactor * m_FlipY
        Me.ImageRotate.Angle = e.Rotation
        m_IsCustomClip = Not e.IsResetClipToTarget
        If e.IsResetClipToTarget Then ResetRubberband()
    End Sub

    ''' <summary>
    ''' Writes the part of the picture inside the frame, as shown, to ClipResultTemp.jpg; the
    ''' frame itself lies on another layer and is left out.
    ''' </summary>
    Private Sub ImageMenu_Capture(sender As Object, e As RoutedEventArgs) Handles ImageMenu.Capture
        Try
            Dim frameWidth As Integer = CInt(m_Rubberband.Width)
            Dim frameHeight As Integer = CInt(m_Rubberband.Height)
            Dim frameOrigin As Point = m_Rubberband.TranslatePoint(New Point(0, 0), Me.ImageLayer)
            Dim layerBrush As New VisualBrush(Me.ImageLayer)
            layerBrush.ViewboxUnits = BrushMappingMode.Absolute
            layerBrush.Viewbox = New Rect(frameOrigin, New Size(frameWidth, frameHeight))
            Dim cropVisual As New DrawingVisual()
            Using dc As DrawingContext = cropVisual.RenderOpen()
                dc.DrawRectangle(layerBrush, Nothing, New Rect(0, 0, frameWidth, frameHeight))
            End Using
            Dim cropBitmap As New RenderTargetBitmap(frameWidth, frameHeight, 96, 96, PixelFormats.Pbgra32)
            cropBitmap.Render(cropVisual)

            Dim myImageTools As New ImageTools
            myImageTools.SaveJpgImage(cropBitmap, "ClipResultTemp.jpg")

            Dim cropResultArgs = New RoutedEventArgs(ImageCropper.CropResultEvent)
            RaiseEvent CropResult(Me, cropResultArgs)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#End Region

#Region "Member Variable Declarations"

    Private m_Image As BitmapImage
    Private m_Rubberband As Rectangle
    Private m_TargetWidth As Double
    Private m_TargetHeight As Double
    Private m_IsCustomClip As Boolean
    Private m_FlipX As Double = 1.0
    Private m_FlipY As Double = 1.0
    Private m_DragStart As Point
    Private m_DragOffset As Vector

#End Region

End Class
