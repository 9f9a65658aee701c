' Root folder node listing a project's data sources. Its children are the current-environment node
' first, when there is an active environment, then one NodeDataSource per project data source.
' Three project events keep the list current. An environment change replaces only the
' current-environment node, inserting the new one at index 0. A data-source change removes and
' re-adds all other nodes, and a table filter change refreshes loaded database nodes. Before
' removing or refreshing, pending NodeDataSource reads are cancelled so they cannot insert
' replacement nodes afterwards.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Controls
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View
Public Class NodoCarpetaBasesDatos
    Inherits Nodo

    Private ReadOnly Proyecto As Proyecto

    Public Sub New(p As Proyecto)
        Me.Proyecto = p
#Disable Warning BC42016 ' conversión implícita de 'Object' a 'Boolean'.
        Me.Dropable = False
#Disable Warning BC42016 ' conversión implícita de 'Object' a 'String'.
        Me.Icono = ImagenesArbol.IcoDatabase
        Me.Texto = ValmeZo.Language.Literals.Database
#Enable Warning BC42016 ' conversión implícita de 'Object' a 'String'.
#Enable Warning BC42016 ' conversión implícita de 'Object' a 'Boolean'.
        Me.Comandos = {ActualizarCommand}

        Me.ConstructorNodos = Function(node) CType(node, Nodo)
        Me.ObtenedorHijos = AddressOf Me.GetChildren
        Me.AutoExpandir = True

        ' Data Sources:

        AddHandler Me.Proyecto.Entornos.EntornoActivoCambiado, AddressOf OnProjectCurrentEnvironmentChanged
        AddHandler Me.Proyecto.TableFilterChanged, AddressOf OnProjetTableFilterChanged
        AddHandler Me.Proyecto.DataSourcesChanged, AddressOf OnProjectDataSourcesChanged
    End Sub

    Private DatabaseInfo As DbInfo

    Public Overrides Sub Actualizar()
        ' Each pending read is cancelled first so a read started before this refresh exits at its
        ' token check instead of inserting a database node.
        For Each db In Me.TreeView.SubNodos(Of NodeDataSource)()
            db.CancelateRefreshDataBase.Cancel()
        Next
        MyBase.Actualizar()
    End Sub

    Private Function GetCurrentEnvironmentNewNode() As NodeDataSource
        ' With no active environment there is no node, and callers skip it.
        Return If(Me.Proyecto.EntornoActivo Is Nothing, Nothing, New NodeDataSource(Me.Proyecto, Me.Proyecto.EntornoActivo.Datasource, Me.Proyecto.EntornoActivo.Name, True))
    End Function

    Private Sub OnProjectCurrentEnvironmentChanged()
        ' The current-environment node may still be a loading NodeDataSource or the NodoBaseDatos
        ' that replaced it; only the first match is removed.
        Dim c = Me.TreeView.SubNodos(Of Nodo)().FirstOrDefault(Function(node) NodeIsCurrentEnvironment(node))
        If Not c Is Nothing Then
            If TypeOf c Is NodeDataSource Then
                c.Cast(Of NodeDataSource).CancelateRefreshDataBase.Cancel()
            End If
            c.RemoveNode()
        End If
        Dim newNode = GetCurrentEnvironmentNewNode()
        If newNode IsNot Nothing Then
            ' Index 0 keeps the current environment first, the same order GetChildren produces.
            Me.TreeView.Items.Insert(0, newNode)
        End If
    End Sub

    Private Sub OnProjetTableFilterChanged()
        ' Only nodes that finished loading are refreshed; data sources still loading are left
        ' alone.
        For Each db In Me.TreeView.SubNodos(Of NodoBaseDatos)()
            db.Actualizar()
        Next
    End Sub

    Private Sub OnProjectDataSourcesChanged()
        ' The current-environment node is kept; every other node is removed and the project's list
        ' is appended after it.
        For Each n In Me.TreeView.SubNodos(Of Nodo).Where(Function(node) Not NodeIsCurrentEnvironment(node))
            If TypeOf n Is NodeDataSource Then
                n.Cast(Of NodeDataSource).CancelateRefreshDataBase.Cancel()
            End If
            n.RemoveNode()
        Next
        For Each it In Me.GetDataSourcesChildren()
            Me.TreeView.Items.Add(it)
        Next
    End Sub

    ''' <summary>
    ''' Both node types carry the flag because a NodeDataSource turns into a NodoBaseDatos after
    ''' loading; any other node counts as not current.
    ''' </summary>
    Public Shared Function NodeIsCurrentEnvironment(node As Nodo) As Boolean
        If TypeOf node Is NodeDataSource Then
            Return node.Cast(Of NodeDataSource).IsCurrentEnvironment
        ElseIf TypeOf node Is NodoBaseDatos Then
            Return node.Cast(Of NodoBaseDatos).IsCurrentEnvironment
        Else
            Return False
        End If
    End Function

    Private Iterator Function GetChildren() As IEnumerable(Of NodeDataSource)
        Dim n = Me.GetCurrentEnvironmentNewNode()
        If n IsNot Nothing Then
            Yield n
        End If
        For Each it In Me.GetDataSourcesChildren()
            Yield it
        Next
    End Function

    Private Iterator Function GetDataSourcesChildren() As IEnumerable(Of NodeDataSource)
        ' A null or empty list yields no nodes.
        If Not Me.Proyecto.DataSources.IsNullOrEmpty Then
            For Each ds In Me.Proyecto.DataSources
                ' The display name falls back from the name to the connection string, then to a
                ' generic label, through IfIsNull.
                Yield New NodeDataSource(Me.Proyecto, ds, ds.Name.IfIsNull(ds.ConnectionString).IfIsNull(ValmeZo.Language.Literals.DataSources), False)
            Next
        End If
    End Function

End Class
End Namespace
