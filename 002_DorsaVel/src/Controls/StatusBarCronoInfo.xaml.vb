Imports DevExpress.Xpf.Bars

Namespace Controls
''' <summary>
''' Control para mostrar en la barra de estado la información relevante.
''' </summary>
''' <remarks></remarks>
Public Class StatusBarCronoInfo
    Inherits DevExpress.Xpf.Bars.BarLinkContainerItem

    Public Shared ReadOnly Property LocalUser As String
        Get
            Return $"{Environment.UserDomainName}\{Environment.UserName}"
        End Get
    End Property


    Public Shared ReadOnly Property AssemblyDescription As String
        Get
            Return ValmeZo.EntryAssembly.LongDescription
        End Get
    End Property

    Public Sub New()

        ' Llamada necesaria al diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub


End Class
End Namespace
