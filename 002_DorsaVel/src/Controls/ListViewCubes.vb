' Shows Cube objects, drawing each with a green cube icon and its Name, and creates, edits and
' deletes cubes through PanelCubeProperties, asking for confirmation before a delete. The shared
' constructor installs the generated template and this item template for the type. New cubes are
' kept only when LocalCubesFolder is set, and both new and edited cubes are saved at once.
Imports ValmeZo
Imports DorsaVel.Paneles
Imports DorsaVel.Reports
Imports System.IO
Imports System.Windows

Namespace Controls
Public Class ListViewCubes
    Inherits ListViewBase(Of Cube)

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared ReadOnly LocalCubesFolderProperty As DependencyProperty = DependencyProperty.Register("LocalCubesFolder", _
        GetType(DirectoryInfo), GetType(ListViewCubes))

    ''' ----------------------------------------------------------------------------------------------------
    Shared Sub New()
        OverrideTemplate(GetType(ListViewCubes))

        ' The item template is built in code: an ImagenConTexto with a fixed icon of size 16.0,
        ' whose text binds to each item's Name.
        Dim itemTemplateFrameElement As New FrameworkElementFactory(GetType(ImagenConTexto))
        itemTemplateFrameElement.SetValue(ImagenConTexto.ImageSourceProperty, Recursos.BitmapImage("/Resources/img/16x16/cube_green.png"))
        itemTemplateFrameElement.SetValue(ImagenConTexto.ImageSizeProperty, 16.0)
        itemTemplateFrameElement.SetValue(ImagenConTexto.TextProperty, New System.Windows.Data.Binding("Name"))
        Dim itemTemplate As DataTemplate = New DataTemplate() With {
            .VisualTree = itemTemplateFrameElement
        }

        ItemTemplatePropertyKey.OverrideMetadata(GetType(ListViewCubes), New FrameworkPropertyMetadata(itemTemplate))
    End Sub

    Public Property LocalCubesFolder() As DirectoryInfo
        Get
            Return DirectCast(GetValue(LocalCubesFolderProperty), DirectoryInfo)
        End Get
        Set(value As DirectoryInfo)
            SetValue(LocalCubesFolderProperty, value)
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return ValmeZo.Language.Literals.LocalCubesColon
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public Sub New()
        ' The base constructor already created and listed these commands, so renaming them here
        ' also changes the entries in ListViewCommands and ItemCommands.
        NewItemCommand.Name = ValmeZo.Language.Literals.NewCube
        EditCommand.Name = ValmeZo.Language.Literals.EditConnection
    End Sub

    Protected Overrides Function CreateNewItem() As Cube
        Dim newCube As New Cube()
        ' EditCube runs first, so the dialog appears even without a folder. If it returns False or
        ' LocalCubesFolder is Nothing, the cube is dropped and Nothing makes NewItem add nothing.
        ' Otherwise the file name comes from FindAvailableFileName using DataBaseSchema and the
        ' cube extension.
        If PanelCubeProperties.EditCube(newCube) AndAlso LocalCubesFolder IsNot Nothing Then
            Dim file As FileInfo = LocalCubesFolder.FindAvailableFileName(newCube.DataBaseSchema, FileExtensions.cube)
            newCube.CubeLocation = New FileLocation(file)
            newCube.Save()
            Return newCube
        Else
            Return Nothing
        End If
    End Function

    Protected Overrides Function EditItem(item As Cube) As Cube
        ' Changes the cube in place, saves it and returns the same instance; Nothing means the
        ' dialog returned False.
        If PanelCubeProperties.EditCube(item) Then
            item.Save()
            Return item
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Sub Delete(item As Cube)
        ' Only after confirmation are the cube's own Delete and then the base removal (which fires
        ' OnItemsCollectionChanged) called. Declining changes nothing.
        If UserInteraction.Question(String.Format(ValmeZo.Language.Literals.AskWantDeleteCubeParameterBetweenQuotes, item.DataBaseSchema)) Then
            item.Delete()
            MyBase.Delete(item)
        End If
    End Sub

End Class
End Namespace
