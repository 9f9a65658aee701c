' Builds the context commands offered for a database column, each as a Comando bound to a project
' and a data source. Commands yields them in a fixed order: description, values, then drop. Both
' the values and the drop actions get a ProjectExecutionHandler from the project's
' ExecutionHandler extensions. The drop action also forwards a completion callback, which the
' caller uses to learn the outcome of the execution.
Imports ValmeZo
Imports DorsaVel

Public Module ExtensionesDeColumnInfo

    ''' <summary>
    ''' The project argument is not used; the panel title is Literals.Column and its body is the
    ''' column's LongDescription.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function ShowDescriptionCommand(column As ColumnInfo, p As Proyecto) As Comando
        Return New Comando(Literals.Properties, Sub(x) Wpf.Paneles.PanelTexto.Show(Literals.Column, column.LongDescription))
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Function DropCommand(column As ColumnInfo, p As Proyecto, ds As Sql.IDataSource, onComplete As Action(Of ExecutionStatus)) As Comando
        Return New Comando(Literals.Delete, Sub(x) DropColumn(column, p, ds, onComplete)) With {.Icono = Recursos.BitmapImage("/Resources/img/32x32/delete2.png")}
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Sub DropColumn(column As ColumnInfo, p As Proyecto, ds As Sql.IDataSource, onComplete As Action(Of ExecutionStatus))
        p.ExecutionHandler(ds, onComplete).ExecuteInteractive(New DropTableColumnAction(column))
    End Sub
    <System.Runtime.CompilerServices.Extension>
    Public Function ShowValuesCommand(column As ColumnInfo, p As Proyecto, ds As Sql.IDataSource) As Comando
        Return New Comando(Literals.ShowValues, Sub(x) ShowValues(column, p, ds))
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Sub ShowValues(column As ColumnInfo, p As Proyecto, ds As Sql.IDataSource)
        ' Uses the overload without a completion callback, because only an engine context is
        ' needed from the handler.
        Dim eh = p.ExecutionHandler(ds)
        ' If the handler reports that it cannot execute, no panel opens and the method simply
        ' returns.
        If eh.CheckAndNotifyCanExecute Then
            Wpf.Paneles.PanelFieldValues.Show(column.ColumnName, column.Table.FullTableName, eh.CreateEngineContext)
        End If
    End Sub
    ''' <summary>
    ''' The order of the Yield statements decides the order in the menu; the callback only affects
    ''' the drop command.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Iterator Function Commands(column As ColumnInfo, p As Proyecto, ds As Sql.IDataSource, onDropColumnComplete As Action(Of ExecutionStatus)) As IEnumerable(Of Comando)
        Yield column.ShowDescriptionCommand(p)
        Yield column.ShowValuesCommand(p, ds)
        Yield column.DropCommand(p, ds, onDropColumnComplete)
    End Function

End Module
