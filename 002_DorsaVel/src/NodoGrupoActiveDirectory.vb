Imports ValmeZo

''' <summary>
''' Wraps an ActiveDirectoryGroup as a tree node labelled with the group's name, whose children are
''' built from the group's Groups collection and get an icon picked by group type.
''' </summary>
Public Class NodoGrupoActiveDirectory
    Inherits Nodo
    Public ReadOnly Group As ActiveDirectoryGroup
    Public Sub New(group As ActiveDirectoryGroup)
        Me.Group = group
        MostrarComoPadre = True
        AutoLeerHijos = False
        Me.Texto = group.Name
        ' Subgroups are built as NodoGrupoActiveDirectory too, which gives a recursive tree.
        ConstructorNodos = Function(g) New NodoGrupoActiveDirectory(g)
        ' The lambda captures the constructor argument, the same object held in the ReadOnly Group
        ' field, so children always come from that group.
        ObtenedorHijos = Function() group.Groups
        ' Any other GroupType keeps the default icon.
        If group.GroupType = ActiveDirectoryGroupType.Computer Then
            Icono = Recursos.BitmapImage("/Resources/img/16x16/workstation1.png")
        ElseIf group.GroupType = ActiveDirectoryGroupType.Group Then
            Icono = Recursos.BitmapImage("/Resources/img/16x16/users4.png")
        ElseIf group.GroupType = ActiveDirectoryGroupType.OrganizationalUnit Then
            Icono = Recursos.BitmapImage("/Resources/img/16x16/folder.png")
        End If
    End Sub
End Class
