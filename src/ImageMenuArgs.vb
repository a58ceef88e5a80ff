' Routed event arguments that carry a snapshot of the image menu settings. The constructor hands
' the routed event to the base class, so the args can be raised, and stores the five values.
' Read-only properties expose them, so handlers along the bubbling route all see the same values.
Imports System.ComponentModel
Imports System.Windows
Public Class ImageMenuArgs : Inherits RoutedEventArgs

#Region "Constructor"

    Public Sub New(ByVal routedEvent As RoutedEvent, ByVal ZoomFactor As Double, ByVal Rotation As Double, ByVal IsFlipHorizontal As Boolean, ByVal IsFlipVertical As Boolean, ByVal IsResetClipToTarget As Boolean)
        MyBase.New(routedEvent)
        ' Nothing is validated, so values arrive exactly as passed.
        m_ZoomFactor = ZoomFactor
        m_Rotation = Rotation
        m_IsFlipHorizontal = IsFlipHorizontal
        m_IsFlipVertical = IsFlipVertical
        m_IsResetClipToTarget = IsResetClipToTarget

    End Sub

#End Region  'Constructor

#Region "Class Property Declarations"

    ''' <summary>
    ''' Scale factor; the menu sends 0.25, 0.5, 1.0, 1.25 or 1.5.
    ''' </summary>
    Public ReadOnly Property ZoomFactor() As Double
        Get
            Return m_ZoomFactor
        End Get
    End Property

    ''' <summary>
    ''' Rotation in degrees; the menu sends 0, 90, 180 or 270.
    ''' </summary>
    Public ReadOnly Property Rotation() As Double
        Get
            Return m_Rotation
        End Get
    End Property

    ''' <summary>
    ''' True only in the single event raised by a horizontal flip click.
    ''' </summary>
    Public ReadOnly Property IsFlipHorizontal() As Boolean
        Get
            Return m_IsFlipHorizontal
        End Get
    End Property


    Public ReadOnly Property IsFlipVertical() As Boolean
        Get
            Return m_IsFlipVertical
        End Get
    End Property

    ''' <summary>
    ''' True when ResetClip is selected, False when CustomClip is selected.
    ''' </summary>
    Public ReadOnly Property IsResetClipToTarget() As Boolean
        Get
            Return m_IsResetClipToTarget
        End Get
    End Property


#End Region  'Class Property Declarations

#Region "Member Variable Declarations"

    Private m_ZoomFactor As Double
    Private m_Rotation As Double
    Private m_IsFlipHorizontal As Boolean
    Private m_IsFlipVertical As Boolean
    Private m_IsResetClipToTarget As Boolean

#End Region   'Member Variable Declarations

End Class
