' Shows the stored maximum width, maximum height, crop flag, destination folder and quality in the
' window's controls when it opens, and writes them back to My.Settings only when Save passes
' validation. The two dimension boxes clear themselves as soon as their text stops being numeric.
' Cancel closes without saving, and a successful Save closes after persisting.
Imports System.Windows
Partial Public Class Settings
    Private Sub tb_maxwidth_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles tb_maxwidth.TextChanged
        ' A single bad keystroke wipes the whole box, so typing "12a" leaves it empty rather than
        ' "12".
        If Not IsNumeric(tb_maxwidth.Text) Then
            tb_maxwidth.Text = ""
        End If
    End Sub

    Private Sub tb_maxheight_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles tb_maxheight.TextChanged
        If Not IsNumeric(tb_maxheight.Text) Then
            tb_maxheight.Text = ""
        End If
    End Sub


    Private Sub SettingsWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' These assignments raise the TextChanged handlers, so a stored value that isn't numeric
        ' shows as an empty box.
        tb_maxwidth.Text = My.Settings.MaxWidth
        tb_maxheight.Text = My.Settings.MaxHeight
        cb_crop.IsChecked = My.Settings.Crop
        tb_destinationfld.Text = My.Settings.DestinationFolder
        Slider1.Value = My.Settings.Quality
    End Sub

    Private Sub btn_browse_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btn_browse.Click
        Dim fileDialog As New Forms.FolderBrowserDialog
        fileDialog.ShowNewFolderButton = True
        ' The folder box changes only when the dialog returns OK; cancelling keeps the previous
        ' path.
        If fileDialog.ShowDialog() = Forms.DialogResult.OK Then
            tb_destinationfld.Text = fileDialog.SelectedPath
        End If
    End Sub

    Private Sub Btn_Save_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Btn_Save.Click
        If Not IsNumeric(tb_maxheight.Text) Then
            MessageBox.Show("Please enter a valid max height")
            tb_maxheight.Focus()
        ElseIf Not IsNumeric(tb_maxwidth.Text) Then
            MessageBox.Show("Please enter a valid max width")
            tb_maxwidth.Focus()
        ElseIf CInt(tb_maxheight.Text) <= 0 AndAlso CInt(tb_maxwidth.Text) <= 0 Then
            MessageBox.Show("Either max width or height should be greater than 0")
            tb_maxwidth.Focus()
        Else
            My.Settings.MaxWidth = tb_maxwidth.Text
            My.Settings.MaxHeight = tb_maxheight.Text
            My.Settings.Crop = cb_crop.IsChecked
            ' Trim drops spaces around a typed path before it is stored.
            My.Settings.DestinationFolder = Trim(tb_destinationfld.Text)
            My.Settings.Quality = Slider1.Value
            My.Settings.Save()
            Me.Close()

        End If
    End Sub

    Private Sub Btn_Cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Btn_Cancel.Click
        Me.Close()
    End Sub

    Private Sub Slider1_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles Slider1.ValueChanged
        ' ValueChanged can fire while the XAML is still loading, before the label exists. CInt
        ' rounds for display, so 85.6 shows as "86".
        If Not PercentLabel Is Nothing Then
            PercentLabel.Content = CInt(e.NewValue).ToString
        End If
    End Sub
End Class
