Imports System.IO
Imports System.Windows.Media.Imaging

''' <summary>
''' The copyright tag of a JPEG file: read on opening, written with the picture to another file.
''' </summary>
Public Class ExifTools : Implements IDisposable

#Region "Constructor"

    Public Sub New(ByVal fileName As String)
        m_Stream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim decoder As New JpegBitmapDecoder(m_Stream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.None)
        m_Frame = decoder.Frames(0)
        If m_Frame.Metadata Is Nothing Then
            m_Metadata = New BitmapMetadata("jpg")
        Else
            m_Metadata = CType(m_Frame.Metadata, BitmapMetadata).Clone()
        End If
    End Sub

#End Region

#Region "Class Property Declarations"

    ''' <summary>
    ''' The picture's copyright; "" where the file has none.
    ''' </summary>
    Public Property Copyright() As String
        Get
            Return If(m_Metadata.Copyright, String.Empty)
        End Get
        Set(ByVal value As String)
            m_Metadata.Copyright = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Writes the picture with its metadata as it now stands to another file.
    ''' </summary>
    Public Sub Save(ByVal fileName As String)
        Dim encoder As New JpegBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(m_Frame, Nothing, m_Metadata, Nothing))
        Using stream As New FileStream(fileName, FileMode.Create)
            encoder.Save(stream)
        End Using
    End Sub

    ''' <summary>
    ''' Lets the source file go.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Stream.Dispose()
    End Sub

#End Region

#Region "Member Variable Declarations"

    Private m_Stream As FileStream
    Private m_Frame As BitmapFrame
    Private m_Metadata As BitmapMetadata

#End Region

End Class
