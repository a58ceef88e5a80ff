Imports System.Windows
Imports SmartImage

''' <summary>
''' The library's example: a window holding a SmartImageUserControl with a 150 x 200 target.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        Dim app As New Application()
        Dim picture As New SmartImageUserControl()
        picture.TargetWidth = 150
        picture.TargetHeight = 200
        Dim window As New Window()
        window.Title = "SmartImage"
        window.Width = 640
        window.Height = 480
        window.Content = picture
        app.Run(window)
    End Sub

End Module
