Imports ValmeZo

''' <summary>
''' The tree node of a data model: its tables are its children (made by ConstructorNodos).
''' </summary>
Public Class NodeDataModel
    Inherits Nodo

    Public Sub New(model As IDataModel)
        Me.DataModel = model
        Texto = $"{model}"
        Icono = Recursos.BitmapImage("/Resources/img/16x16/tables.png")
        ObtenedorHijos = Function(o) DataModel.TableModels.EmptyIfNull.Cast(Of Object)
    End Sub

    Public ReadOnly Property DataModel As IDataModel
End Class
