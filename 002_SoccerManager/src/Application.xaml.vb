''' <summary>
''' The first window comes from StartupUri in Application.xaml, and no events are handled here.
''' </summary>
Class Application

    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.

End Class
