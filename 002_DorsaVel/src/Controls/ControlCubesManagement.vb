' Lists the cube files found in a local folder and exposes commands that open the
' default-connection panel and the local database check panel. Assigning LocalCubesFolder triggers
' ReadLocalCubes, which replaces the read-only Cubes collection with one Cube per matching file.
' The control's look comes from a template that the shared constructor loads once from a resource
' dictionary and sets as the type's default Template.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports DorsaVel.Paneles
Imports ValmeZo

Namespace Controls
Public Class ControlCubesManagement
    Inherits Control

    Public Shared ReadOnly LocalCubesFolderProperty As DependencyProperty = DependencyProperty.Register(NameOf(LocalCubesFolder),
                                                                                                         GetType(IO.DirectoryInfo),
                                                                                                         GetType(ControlCubesManagement),
                                                                                                         New FrameworkPropertyMetadata(AddressOf OnLocalCubesFolderPropertyChanged))

    ''' <summary>
    ''' Read-only from outside; only ReadLocalCubes assigns it, and it stays Nothing until
    ''' LocalCubesFolder first changes from its default.
    ''' </summary>
    Private Shared ReadOnly CubesPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(Cubes),
                                                                                                            GetType(ObservableCollection(Of Cube)),
                                                                                                            GetType(ControlCubesManagement),
                                                                                                            New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly CubesProperty As DependencyProperty = CubesPropertyKey.DependencyProperty

    ''' <summary>
    ''' The command argument is ignored; executing it only shows the panel.
    ''' </summary>
    Private _SelectDefaultConnectionCommand As New Comando(Sub(args) PanelSelectDefaultConnection.Show())
    Public ReadOnly Property SelectDefaultConnectionCommand As Comando
        Get
            Return _SelectDefaultConnectionCommand
        End Get
    End Property

    Private _CheckLocalDBCommand As New Comando(Sub(args) PanelComprobacionLocalDB.Mostrar())
    Public ReadOnly Property CheckLocalDBCommand As Comando
        Get
            Return _CheckLocalDBCommand
        End Get
    End Property

    Shared Sub New()
        ' Establecemos la plantilla
        ' La plantilla se puede encontrar en Themes/ControlCubesManagementTemplate.xaml
        Dim resources = New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ControlCubesManagementTemplate.xaml", UriKind.Absolute)}
        ' The dictionary entry keyed by this type becomes the default Template for every instance
        ' that does not set its own.
        Control.TemplateProperty.OverrideMetadata(GetType(ControlCubesManagement), New FrameworkPropertyMetadata(resources(GetType(ControlCubesManagement))))
    End Sub

    Public Property LocalCubesFolder As IO.DirectoryInfo
        Get
            Return GetValue(LocalCubesFolderProperty)
        End Get
        Set(value As IO.DirectoryInfo)
            SetValue(LocalCubesFolderProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Runs on every change, including a change to Nothing, so Cubes is rebuilt for the current
    ''' folder each time.
    ''' </summary>
    Private Shared Sub OnLocalCubesFolderPropertyChanged(ccm As ControlCubesManagement, e As DependencyPropertyChangedEventArgs)
        ccm.ReadLocalCubes()
    End Sub

    Public Property Cubes As ObservableCollection(Of Cube)
        Get
            Return GetValue(CubesProperty)
        End Get
        Private Set(value As ObservableCollection(Of Cube))
            SetValue(CubesPropertyKey, value)
        End Set
    End Property

    Private Sub ReadLocalCubes()
        ' A fresh collection is assigned before the checks, so a null or missing folder yields an
        ' empty list rather than the previous folder's cubes, and bindings receive a new
        ' collection instance on each read.
        Cubes = New ObservableCollection(Of Cube)
        If LocalCubesFolder Is Nothing OrElse Not LocalCubesFolder.Exists Then Return
        ' Each file returned for the cube extension pattern becomes one Cube; for example, a
        ' folder with three matching files gives a Cubes.Count of 3.
        For Each file In LocalCubesFolder.GetFilesTopDirectory(FileExtensions.cube.Pattern)
            Cubes.Add(New Cube(New FileLocation(file)))
        Next
    End Sub
End Class
End Namespace
