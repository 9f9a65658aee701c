' Tree node for a foreign key, labelled with its name and showing its description as tooltip. A
' Properties command, also run on double-click, opens the description in a text panel.
Imports Crono.Sql
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel.Paneles
Imports System.Windows.Media.Imaging

Public Class NodeForeignKey
    Inherits Nodo

    Public Property Description As String

    Protected ReadOnly ForeignKey As ForeignKey

    Protected ReadOnly OriginTableName As String
    Private ReadOnly OpenDescriptionCommand As New Comando(Literals.Properties, Sub() PanelTexto.Show(ValmeZo.Language.Literals.ForeignKey, Description), Nothing)

    ''' <summary>
    ''' Both public constructors reduce the table to a name: ITable passes TableName, TableInfo its
    ''' full name.
    ''' </summary>
    Sub New(fk As ForeignKey, table As ITable)
        Me.New(fk, table.TableName)
    End Sub

    Sub New(fk As ForeignKey, table As TableInfo)
        Me.New(fk, table.FullTableName)
    End Sub

    Protected Sub New(fk As ForeignKey, tableFrom As String)
        Me.ForeignKey = fk

        Texto = String.Format("{0}", fk.Name)
        Me.OriginTableName = tableFrom
        Me.Description = fk.Description(tableFrom)

        Icono = Recursos.BitmapImage("/Resources/img/16x16/key_db.png")
        ' A key over several columns gets the column count annotated on its icon.
        If fk.ColumnNames.Count > 1 Then Icono = Icono.AddAnotation(fk.ColumnNames.Count)

        MyBase.ToolTip = Description

        MyBase.Comandos = {OpenDescriptionCommand}
        ComandoDobleClick = OpenDescriptionCommand
    End Sub
End Class
