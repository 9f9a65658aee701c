' Builds the pair of documentation commands for an IDocumentable item and picks the item's icon.
' The open command is available only while doc.IsDocumented() holds. The edit command shows the
' documentation panel and holds a reference to the open command, so that after a successful edit
' the open command re-queries whether it can run. DocumentationCommands creates both commands in
' that order and returns them as a two-element array.
Imports ValmeZo

Public Module ExtensionesDeDocumentable
    ''' <summary>
    ''' Devuelve un comando para abrir la documentación recibida 
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function CreateOpenDocumentationCommand(doc As IDocumentable) As Comando
        ' Whether the command can run comes from doc.IsDocumented(), re-evaluated whenever Comando
        ' re-queries it.
        Return New Comando(Language.Literals.ShowDocumentation, Sub() doc.OpenDocumentation(), Function() doc.IsDocumented()) With {
            .BindVisibility = True,
            .Icono = Recursos.BitmapImage("/Resources/img/16x16/about.png")
            }
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function CreateEditDocumentationCommand(doc As IDocumentable, openDocumentation As Comando, isDocumentationEnabled As Predicate(Of Object)) As Comando
        ' The action goes through the private overload below, which refreshes openDocumentation
        ' once editing succeeds.
        Return New Comando(Language.Literals.EditDocumentation, Sub() EditDocumentation(doc, openDocumentation), isDocumentationEnabled) With {
            .BindVisibility = True,
            .Icono = Recursos.BitmapImage("/Resources/img/16x16/pencil.png")
            }
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function CreateEditDocumentationCommand(doc As IDocumentable, openDocumentation As Comando) As Comando
        ' Passes Nothing as the enabling predicate; Comando decides what a missing predicate
        ' means.
        Return doc.CreateEditDocumentationCommand(openDocumentation, Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function DocumentationCommands(doc As IDocumentable) As IEnumerable(Of Comando)
        Return doc.DocumentationCommands(Nothing)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function DocumentationCommands(doc As IDocumentable, isDocumentationEnabled As Predicate(Of Object)) As IEnumerable(Of Comando)
        Dim openDoc = doc.CreateOpenDocumentationCommand()
        ' The open command must already exist, because the edit command keeps it to refresh after
        ' editing.
        Dim editDoc = doc.CreateEditDocumentationCommand(openDoc, isDocumentationEnabled)

        Return New Comando() {openDoc, editDoc}
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function EditDocumentation(doc As IDocumentable) As Boolean
        Return Paneles.PanelDocumentation.Show(doc)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Private Sub EditDocumentation(doc As IDocumentable, openCommand As Comando)
        ' Refreshes only when the panel's Show returns True; a Nothing openCommand skips the
        ' refresh.
        If doc.EditDocumentation() AndAlso openCommand IsNot Nothing Then
            openCommand.RaiseCanExecuteChanged()
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function DocumentationIcon(doc As IDocumentable) As System.Windows.Media.ImageSource
        ' Business items supply their own icon; any other documentable falls back to the icon of
        ' its runtime type.
        If TypeOf doc Is ICommonBusinessItem Then
            Return DirectCast(doc, ICommonBusinessItem).Icono()
        Else
            Return doc.GetType().Icon()
        End If
    End Function

End Module
