Imports System.Windows

Partial Class Application

    ' Propiedades de aplicación, como los eventos Startup, Exit y DispatcherUnhandledException
    ' se pueden establecer en este archivo.

End Class
