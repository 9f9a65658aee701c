Namespace Controls

    ''' <summary>
    ''' Behaves like TabControlExtendido; its markup adds no content.
    ''' </summary>
    Public Class TabControlMultiline
        Inherits TabControlExtendido

        Public Sub New()

            ' Las llamadas son necesarias para el diseñador.
            InitializeComponent()

            ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        End Sub

    End Class

End Namespace
