Imports System.IO
Imports System.Windows
Imports Microsoft.Win32


Partial Public Class ImageDashboard
    ''' <summary>
    ''' Both events use the Bubble strategy, so after this control raises them they travel up the
    ''' element tree, where ancestors can handle them by the RoutedEvent field.
    ''' </summary>
    Public Shared ReadOnly FileLoadedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("FileLoadedEvent", RoutingStrategy.Bubble, GetType(FileLoadedEventHandler), GetType(ImageDashboard))
    Public Shared ReadOnly MetaDataChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("MetaDataChangedEvent", RoutingStrategy.Bubble, GetType(MetaDataChangedEventHandler), GetType(ImageDashboard))

    ''' <summary>
    ''' The delegate has the (Object, RoutedEventArgs) signature, which lets routed event
    ''' registration and the custom event accessors accept it.
    ''' </summary>
    Public Delegate Sub FileLoadedEventHandler(sender As Object, e As RoutedEventArgs)
    Public Delegate Sub MetaDataChangedEventHandler(sender As Object, e As RoutedEventArgs)

    ''' <summary>
    ''' The accessors store no delegate list of their own; they forward to the element's routed
    ''' handler store, so handlers added here and handlers added elsewhere through FileLoadedEvent
    ''' are all called.
    ''' </summary>
    Public Custom Event FileLoaded As FileLoadedEventHandler
        AddHandler(value As FileLoadedEventHandler)
            Me.AddHandler(FileLoadedEvent, value)
        End AddHandler
        RemoveHandler(value As FileLoadedEventHandler)
            Me.RemoveHandler(FileLoadedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            ' The sender argument is ignored; the routed event system sets Source and sender from
            ' the element that raises it.
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Custom Event MetaDataChanged As MetaDataChangedEventHandler
        AddHandler(value As MetaDataChangedEventHandler)
            Me.AddHandler(MetaDataChangedEvent, value)
        End AddHandler
        RemoveHandler(value As MetaDataChangedEventHandler)
            Me.RemoveHandler(MetaDataChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Private Sub SaveImageToFile_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles SaveImageToFile.Click
        ' Show save file dialog box
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.FileName = "Image"
        dlg.DefaultExt = ".jpg"
        dlg.Filter = "Images (.jpg)|*.jpg"

        ' ShowDialog returns a nullable Boolean, and only True passes the test, so both False and
        ' Nothing count as a cancel.
        Dim result? As Boolean = dlg.ShowDialog()
        If result = True Then
            ' The relative name resolves against the process's current directory at call time, so
            ' these handlers share the working files only while that directory does not change.
            Dim tempFile As New FileInfo("ClipResultTemp.jpg")
            Dim sourceFile As String = tempFile.FullName
            Dim targetFile As String = dlg.FileName
            Try
                File.Copy(sourceFile, targetFile, True)
                ' The panel hides only after the copy succeeds; a failed copy, such as one before
                ' any crop, leaves it visible and shows its message.
                Visibility = Windows.Visibility.Collapsed
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    Private Sub SaveMetaData_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles SaveMetaData.Click
        Try
            Dim currentImage As New FileInfo("ClipResultTemp.jpg")
            Dim filePath As String = currentImage.FullName
            Dim newFilename As String
            ' The Using block ends before File.Copy, so the ExifTools object is disposed before
            ' ClipResultTemp.jpg is overwritten.
            Using exifFile = New ExifTools(filePath)

                ' The panel's text is passed unchanged, so empty text is written as is.
                exifFile.Copyright = Me.MetaDataText.Text
                currentImage = New FileInfo("ClipTextTemp.jpg")
                newFilename = currentImage.FullName
                ' The tags are saved to a second file and then copied over the working copy. If any
                ' step throws, the working copy is let go, the event is not raised and only the
                ' message is shown.
                exifFile.Save(newFilename)
            End Using
            File.Copy(newFilename, filePath, True)


            Dim newEventArgs = New RoutedEventArgs(ImageDashboard.MetaDataChangedEvent)
            RaiseEvent MetaDataChanged(Me, newEventArgs)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub LoadImageFromFile_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles LoadImageFromFile.Click
        Try
            ' Show open file dialog box
            Dim dlg As New Microsoft.Win32.OpenFileDialog()
            dlg.FileName = "*"
            dlg.DefaultExt = ".Jpg"
            dlg.Filter = "BMP|*.bmp|GIF|*.gif|JPG|*.jpg;*.jpeg|PNG|*.png|TIFF|*.tif;*.tiff|All Graphics Types|*.bmp;*.jpg;*.jpeg;*.png;*.tif;*.tiff"

            Dim result? As Boolean = dlg.ShowDialog()
            If result = True Then
                ' The selected file is copied byte for byte whatever its format, so a PNG is
                ' stored under the .jpg name without being converted.
                Dim currentImage As New FileInfo("ClipSourceTemp.jpg")
                Dim clipSourceFile As String = currentImage.FullName
                Dim selectedFile As String = dlg.FileName
                File.Copy(selectedFile, clipSourceFile, True)

                ' The event arguments carry no path, so listeners have to open ClipSourceTemp.jpg
                ' themselves.
                Dim fileLoadedArgs = New RoutedEventArgs(ImageDashboard.FileLoadedEvent)
                RaiseEvent FileLoaded(Me, fileLoadedArgs)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub Cancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Cancel.Click
        ' Cancel only hides the panel and leaves every working file in place.
        Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
