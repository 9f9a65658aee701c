' Checks whether three LocalDB instances, v11.0, v12.0 and MSSQLLocalDB, accept a connection, and
' shows the result for each in a fixed-size window without a cancel button. The checks run when
' the panel loads and again whenever RefreshCommand runs. Each check is an Async Sub, so
' VerificarTodasLocalDB starts all three without waiting, and they can finish in any order. Each
' check shows a loading image, tests the connection on a thread-pool task, then sets green or red
' text and an icon on its own ImagenConTexto.
Imports System.Windows
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel.Controls
Imports DevExpress.Xpf.Ribbon

Namespace Paneles
    Public Class PanelComprobacionLocalDB
        Inherits PanelBase

        Public Sub OnLoaded() Handles Me.Loaded
            VerificarTodasLocalDB()
        End Sub

        Public Property RefreshCommand As New Comando(Sub() VerificarTodasLocalDB())

        Public Shared Sub Mostrar()
            VentanaBase.MostrarVentana(New PanelComprobacionLocalDB)
        End Sub
        Public Sub New()
            MyBase.New("LocalDB")
            Me.InitializeComponent()
            Me.StartSize = New Size(MyBase.MinWidth, MyBase.MinHeight)
            Me.DataContext = New Clon(Me)
            '
            MyBase.AcceptIconVisible = False
            MyBase.MostrarBtnCancelar = False
            MyBase.IsWidthSizable = False
            MyBase.IsHeightSizable = False
        End Sub

        Private Sub VerificarTodasLocalDB()
            Me.VerificarExistenciaLocalDB("v11.0")
            Me.VerificarExistenciaLocalDB("v12.0")
            Me.VerificarExistenciaLocalDB("MSSQLLocalDB")
        End Sub

        Private Async Sub VerificarExistenciaLocalDB(version As String)
            Dim img As ImagenConTexto = Nothing
            ' Any version other than v11.0 and v12.0 goes to localdb2016, so "MSSQLLocalDB" lands
            ' in the last branch.
            If version = "v11.0" Then
                img = Me.localdb2012
            ElseIf version = "v12.0" Then
                img = Me.localdb2014
            Else
                img = Me.localdb2016
            End If
            img.ImageSource = Recursos.BitmapImage("/Resources/img/loading4.gif")
            img.Text = String.Empty

            ' The server name is built from the version, so "v12.0" gives "(localdb)\v12.0".
            Dim dts As New Sydadex.Sql.DatasourceSqlServer With {
                .Server = String.Format("(localdb)\{0}", version)
            }
            ' The connection test runs off the UI thread so the window stays responsive, and Await
            ' returns to the UI context before the image and text are changed.
            Dim res = Await System.Threading.Tasks.Task.Run(Function() dts.TestConnection)
            ' Only Correct counts as available; every other result type shows the not-available
            ' state.
            If res.ResultType = ExecutionResultType.Correct Then
                img.Foreground = Brushes.Green
                img.Text = Literals.Available
                img.ImageSource = Recursos.BitmapImage("/Resources/img/24x24/check2.png")
            Else
                img.Foreground = Brushes.Red
                img.Text = Literals.NotAvailable
                img.ImageSource = Recursos.BitmapImage("/Resources/img/24x24/delete2.png")
            End If
        End Sub

    End Class
End Namespace
