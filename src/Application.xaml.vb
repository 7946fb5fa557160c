Public Class Application
    ' Application.xaml opens Window1.xaml (MainWindow) when the program starts.
End Class
