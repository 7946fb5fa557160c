' Takes image files dropped on the window, previews each one, and writes a scaled or cropped
' thumbnail for it into the destination folder from My.Settings. For each dropped file, showImage
' loads the file into Image1 and saveImage reads the path back from Image1.Source. That path goes
' to createThumbImages with the configured maximum width and height. createThumbImages works out a
' scale ratio, calls doTheResize and, in crop mode, doTheCropResize, then saves through an encoder
' found by GetEncoderInfo. Image1.Source is the only state passed between these steps, so loading
' a file must come before saving it.
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Media.Imaging

Public Class MainWindow
    Public largeThumbX As Integer = 200
    Public largeThumbY As Integer = 200
    Public appPath As String = System.Windows.Forms.Application.StartupPath

    ''' <summary>
    ''' With no argument it shows the packed placeholder image. DecodePixelWidth decodes the preview
    ''' at 250 pixels wide, which keeps large photos cheap to display. Errors from building the Uri
    ''' or loading the image go to the caller.
    ''' </summary>
    Private Sub showImage(Optional iSource As String = "")
        If iSource = "" Then iSource = "pack://application:,,,/MyPicResizer;component/Resources/draghere.jpg"

        Dim bitmap As BitmapImage = New BitmapImage()
        bitmap.BeginInit()
        bitmap.UriSource = New Uri(iSource)
        bitmap.DecodePixelWidth = 250
        bitmap.EndInit()
        Me.Image1.Source = bitmap
    End Sub

    Sub image1drop(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs) Handles Image1.Drop
        ' At least one limit must be positive. A zero limit leaves that side free and is handled
        ' by createThumbImages.
        If Not (My.Settings.MaxWidth > 0 OrElse My.Settings.MaxHeight > 0) Then
            System.Windows.MessageBox.Show("Please set height or width in settings")
        ElseIf Not System.IO.Directory.Exists(My.Settings.DestinationFolder) Then
            System.Windows.MessageBox.Show("Please set a valid destination folder")
        ElseIf e.Data.GetData(System.Windows.DataFormats.FileDrop) IsNot Nothing Then
            ' Note that you can have more than one file.
            Dim filePaths As String() = CType(e.Data.GetData(System.Windows.DataFormats.FileDrop), String())
            ' Files are handled one at a time in drop order, and the message after the loop
            ' appears even if some files failed.
            For Each filePath As String In filePaths
                Dim FI As New FileInfo(filePath)
                Try
                    showImage(FI.FullName)
                Catch ex As Exception
                    System.Windows.MessageBox.Show("Could not load " & filePath & ": " & ex.Message)
                    ' Skipping saveImage here matters, because Image1 still holds the previous
                    ' file and saving would resize that file a second time.
                    Continue For
                End Try
                saveImage()
            Next
            System.Windows.MessageBox.Show("Resize done")
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        showImage("")
    End Sub
    Private Sub saveImage()

        ' The source path is read back from the displayed image, so showImage must load each file
        ' before this runs.
        Dim bitmapBeingUsed As BitmapImage = CType(Me.Image1.Source, BitmapImage)

        ' OriginalString is the exact path string handed to the Uri in showImage, so it can be
        ' passed straight to Image.FromFile.
        createThumbImages(bitmapBeingUsed.UriSource.OriginalString, My.Settings.MaxWidth, My.Settings.MaxHeight)
    End Sub


    ''' <summary>
    ''' Opens with the placeholder preview.
    ''' </summary>
    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Dim bitmap As BitmapImage = New BitmapImage()
        Me.Image1.Source = bitmap
        showImage()
    End Sub

    'used for the thumbnail code
    Private Function doTheCropResize(original As Image, newWidth As Integer, newHeight As Integer, _cropShape As System.Drawing.Rectangle) As Image

        ' The crop box is limited to the size of the scaled image. For example, a 150x100 image
        ' with a 200x200 limit gives a 150x100 crop. The crop starts at the X and Y the caller
        ' set, which is 0,0 here, so the top-left region is kept.
        Dim x As Integer = Math.Min(newWidth, original.Width)
        Dim y As Integer = Math.Min(newHeight, original.Height)

        _cropShape.Width = x
        _cropShape.Height = y

        Dim bmp As New Bitmap(x, y)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.InterpolationMode = InterpolationMode.HighQualityBicubic

        g.DrawImage(original, New Rectangle(0, 0, bmp.Width, bmp.Height), _cropShape, GraphicsUnit.Pixel)
        g.Dispose()
        _cropShape = Nothing

        Return bmp

    End Function

    ''' <summary>
    ''' Draws the image stretched to exactly the given size. Aspect ratio is kept only because the
    ''' caller derives both sides from one ratio.
    ''' </summary>
    Private Function doTheResize(ByVal original As Image, ByVal newWidth As Integer, ByVal newHeight As Integer) As Image
        Dim bmp As New Bitmap(newWidth, newHeight)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.InterpolationMode = InterpolationMode.HighQualityBicubic
        g.DrawImage(original, 0, 0, newWidth, newHeight)
        g.Dispose()
        Return bmp
    End Function

    Private Sub createThumbImages(ByVal sName As String, sizeX As Integer, sizeY As Integer)
        Dim smallThumbCropArea As System.Drawing.Rectangle

        ' For example, 200x0 and Photo.JPG give thumb_200x0_Photo.jpg.
        Dim filePrefix As String = "thumb_" & sizeX & "x" & sizeY & "_"
        Dim intMaxWidth As Integer = sizeX
        Dim intMaxHeight As Integer = sizeY
        Dim destPath As String = My.Settings.DestinationFolder
        Dim eps As EncoderParameters
        eps = New EncoderParameters(1)
        eps.Param(0) = New EncoderParameter(Encoder.Quality, CLng(My.Settings.Quality))
        Dim info As ImageCodecInfo = GetEncoderInfo("image/jpeg")
        Dim infoBMP As ImageCodecInfo = GetEncoderInfo("image/bmp")
        Dim infoGIF As ImageCodecInfo = GetEncoderInfo("image/gif")
        Dim infoPNG As ImageCodecInfo = GetEncoderInfo("image/png")
        Dim original As System.Drawing.Bitmap = Nothing
        Dim thumb As System.Drawing.Image = Nothing
        Dim FullImageName As String = String.Empty
        Try

            ' Only these four extensions are handled. Others, such as .jpeg or .tif, return
            ' without writing anything.
            Select Case System.IO.Path.GetExtension(sName).ToLower()
                Case ".jpg", ".bmp", ".gif", ".png"
                Case Else
                    Return
            End Select

            original = System.Drawing.Image.FromFile(sName)

            FullImageName = destPath & "\" & filePrefix & System.IO.Path.GetFileNameWithoutExtension(sName) & System.IO.Path.GetExtension(sName).ToLower()

            ' VB's / operator gives a Double here, so 200 / 800 is 0.25 and not 0.
            Dim ratioX As Double = intMaxWidth / original.Width
            Dim ratioY As Double = intMaxHeight / original.Height
            Dim ratio As Double
            Dim newWidth As Integer
            Dim newHeight As Integer

            ' In fit mode, a zero limit makes its ratio 0, so the other side's ratio is used. With
            ' 1600x1200 and a 200x200 limit, the ratios are 0.125 and 0.1667, so the smaller one
            ' gives 200x150. This mode can enlarge images smaller than the limit.
            If Not My.Settings.Crop OrElse intMaxWidth = 0 OrElse intMaxHeight = 0 Then
                If intMaxWidth = 0 Then
                    ratio = ratioY
                ElseIf intMaxHeight = 0 Then
                    ratio = ratioX
                Else
                    ratio = Math.Min(ratioX, ratioY)
                End If

                newWidth = CInt(Math.Abs(original.Width * ratio))
                newHeight = CInt(Math.Abs(original.Height * ratio))

                thumb = doTheResize(original, newWidth, newHeight)
            Else
                ' Crop mode uses the larger ratio so the image covers the box. With 1600x1200 and
                ' a 200x200 limit, 0.1667 gives 267x200, which is then cropped to 200x200.
                ratio = Math.Max(ratioX, ratioY)
                If ratio > 1 Then ratio = 1 'don't enlarge

                newWidth = CInt(Math.Abs(original.Width * ratio))
                newHeight = CInt(Math.Abs(original.Height * ratio))
                smallThumbCropArea.Width = intMaxWidth
                smallThumbCropArea.Height = intMaxHeight

                thumb = doTheResize(original, newWidth, newHeight)
                smallThumbCropArea.X = 0
                smallThumbCropArea.Y = 0

                Dim scaled As System.Drawing.Image = thumb
                thumb = doTheCropResize(scaled, intMaxWidth, intMaxHeight, smallThumbCropArea)
                ' The intermediate scaled bitmap is freed here, since the crop draws into a new
                ' bitmap.
                scaled.Dispose()
            End If

            ' The encoder follows the source extension, so each thumbnail keeps its original
            ' format.
            Select Case System.IO.Path.GetExtension(sName).ToLower()
                Case ".jpg"
                    thumb.Save(FullImageName, info, eps)
                Case ".bmp"
                    thumb.Save(FullImageName, infoBMP, eps)
                Case ".gif"
                    thumb.Save(FullImageName, infoGIF, eps)
                Case ".png"
                    thumb.Save(FullImageName, infoPNG, eps)
            End Select

        Catch ex As Exception
            System.Windows.MessageBox.Show("Could not resize " & sName & ": " & ex.Message)
        Finally
            ' Disposing the original releases the file lock that Image.FromFile holds on the
            ' source file.
            If original IsNot Nothing Then original.Dispose()
            If thumb IsNot Nothing Then thumb.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Scans the installed GDI+ encoders for the first one with a matching MIME type. It is called
    ''' four times for every thumbnail.
    ''' </summary>
    Private Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function

    Private Sub Btn_Settings_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Btn_Settings.Click
        ' The dialog is modal, and new values take effect on the next drop because each drop reads
        ' My.Settings again.
        Dim MyDialog As New Settings
        MyDialog.ShowDialog()

    End Sub
End Class
