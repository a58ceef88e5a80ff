' A WPF user control that collects image display settings (rotation, zoom, clip mode and flips)
' and reports them to ancestor elements through two bubbling routed events. Radio-button and flip
' handlers update private fields, then raise SelectionChanged with an ImageMenuArgs that carries
' the whole current state, not just the changed value. Flip flags are one-shot: each is true only
' for the event its click raises. The capture button raises a separate data-less Capture event.
' Closing collapses the control, and any visibility change resets the radio buttons to their
' defaults.
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Partial Public Class ImageMenu : Inherits UserControl

#Region "Constructor"

    Public Sub New()
        ' Defaults are set before InitializeComponent so that any Checked handler firing during
        ' initialization builds its event args from known values.
        m_ZoomFactor = 1.0
        m_Rotation = 0.0
        m_IsFlipHorizontal = False
        m_IsFlipVertical = False
        m_IsResetClipToTarget = True

        InitializeComponent()

        ' These assignments can fire RB_Checked, which raises SelectionChanged with the default
        ' state.
        Me.Rotate0.IsChecked = True
        Me.Zoom100.IsChecked = True
        Me.FlipHorz.IsChecked = False
        Me.FlipVert.IsChecked = False
        Me.ResetClip.IsChecked = True
    End Sub

#End Region

#Region "Event"

    ''' <summary>
    ''' The Custom event which allows this object 
    ''' to act as a bubbling command.
    ''' </summary>
    Public Custom Event SelectionChanged As SelectionChangedEventHandler
        AddHandler(ByVal value As SelectionChangedEventHandler)
            ' Storing handlers in the routed event system, not a CLR delegate, lets handlers
            ' attached on ancestor elements receive the bubbled event too.
            Me.AddHandler(SelectionChangedEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As SelectionChangedEventHandler)
            Me.RemoveHandler(SelectionChangedEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As SmartImage.ImageMenuArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event
    Public Delegate Sub SelectionChangedEventHandler(ByVal sender As Object, ByVal e As ImageMenuArgs)
    ''' <summary>
    ''' Registered once per type; Bubble routes the event from this control up through its parents.
    ''' </summary>
    Public Shared ReadOnly SelectionChangedEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("SelectionChanged",
            RoutingStrategy.Bubble, GetType(SelectionChangedEventHandler), GetType(ImageMenu))

    Public Custom Event Capture As CaptureEventHandler
        AddHandler(ByVal value As CaptureEventHandler)
            Me.AddHandler(CaptureEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As CaptureEventHandler)
            Me.RemoveHandler(CaptureEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event
    Public Delegate Sub CaptureEventHandler(ByVal sender As Object, ByVal e As RoutedEventArgs)
    Public Shared ReadOnly CaptureEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("CaptureEvent",
            RoutingStrategy.Bubble, GetType(CaptureEventHandler), GetType(ImageMenu))


#End Region

#Region "Local Variables"

    Private m_ZoomFactor As Double
    Private m_Rotation As Double
    Private m_IsFlipHorizontal As Boolean
    Private m_IsFlipVertical As Boolean
    Private m_IsResetClipToTarget As Boolean

#End Region

#Region "Event Handler"

    Private Sub Close_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Close.Click
        Me.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Only Checked is handled, so within a radio group just the newly selected button raises an
    ''' event. Example: with Rotate90 selected, choosing Zoom50 sends zoom 0.5 and rotation 90. A
    ''' name matching no case leaves the state unchanged but still raises.
    ''' </summary>
    Private Sub RB_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Rotate0.Checked, Rotate90.Checked, Rotate180.Checked, Rotate270.Checked, Zoom25.Checked, Zoom50.Checked, Zoom100.Checked, Zoom125.Checked, Zoom150.Checked, ResetClip.Checked, CustomClip.Checked
        Dim RB As RadioButton = CType(sender, RadioButton)
        Select Case RB.Name
            Case "Rotate0"
                m_Rotation = 0.0
            Case "Rotate90"
                m_Rotation = 90.0
            Case "Rotate180"
                m_Rotation = 180.0
            Case "Rotate270"
                m_Rotation = 270.0
            Case "Zoom25"
                m_ZoomFactor = 0.25
            Case "Zoom50"
                m_ZoomFactor = 0.5
            Case "Zoom100"
                m_ZoomFactor = 1.0
            Case "Zoom125"
                m_ZoomFactor = 1.25
            Case "Zoom150"
                m_ZoomFactor = 1.5
            Case "ResetClip"
                m_IsResetClipToTarget = True
            Case "CustomClip"
                m_IsResetClipToTarget = False
        End Select
        ' Every event carries all five values, so a handler can apply the full state instead of
        ' tracking deltas.
        Dim Args As ImageMenuArgs = New ImageMenuArgs(SelectionChangedEvent, m_ZoomFactor, m_Rotation, m_IsFlipHorizontal, m_IsFlipVertical, m_IsResetClipToTarget)
        Me.RaiseEvent(Args)
    End Sub

    Private Sub FlipHorz_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles FlipHorz.Click
        ' RaiseEvent runs handlers synchronously, so they see True and later events see False
        ' again; handlers must treat a flip as a single action, not a persistent setting.
        m_IsFlipHorizontal = True
        Dim Args As ImageMenuArgs = New ImageMenuArgs(SelectionChangedEvent, m_ZoomFactor, m_Rotation, m_IsFlipHorizontal, m_IsFlipVertical, m_IsResetClipToTarget)
        Me.RaiseEvent(Args)
        m_IsFlipHorizontal = False
    End Sub

    Private Sub FlipVert_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles FlipVert.Click
        m_IsFlipVertical = True
        Dim Args As ImageMenuArgs = New ImageMenuArgs(SelectionChangedEvent, m_ZoomFactor, m_Rotation, m_IsFlipHorizontal, m_IsFlipVertical, m_IsResetClipToTarget)
        Me.RaiseEvent(Args)
        m_IsFlipVertical = False
    End Sub

    ''' <summary>
    ''' Fires both when shown and when hidden. Setting an already-checked button does not raise
    ''' Checked, so only groups whose selection actually changes send SelectionChanged.
    ''' </summary>
    Private Sub ImageMenu_IsVisibleChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        Me.Rotate0.IsChecked = True
        Me.Zoom100.IsChecked = True
        Me.FlipVert.IsChecked = False
        Me.FlipHorz.IsChecked = False
        Me.ResetClip.IsChecked = True
    End Sub

    Private Sub CaptureButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CaptureButton.Click
        Dim args As RoutedEventArgs = New RoutedEventArgs(CaptureEvent)
        Me.RaiseEvent(args)
    End Sub

#End Region

End Class
