' Wraps a CREATE VIEW statement, giving it the view icon and the View text from
' Common.Language.Literals as its instruction type.
Imports ValmeZo

''' <summary>
''' Entidad Tabla
''' </summary>
<TipoCreate(Sql.InstructionType.CreateView)>
Public Class Vista
    Inherits ViewStatementInfo

    Public Sub New(file As SydadexFile, i As Sql.IStatement)
        MyBase.New(file, i)
    End Sub

    Public Overrides ReadOnly Property Icon As Images16
        Get
            Return Images16.VisualBasicView_16x16
        End Get
    End Property

    Public Overrides Function GetInstructionType() As String
        Return Common.Language.Literals.View
    End Function

End Class
