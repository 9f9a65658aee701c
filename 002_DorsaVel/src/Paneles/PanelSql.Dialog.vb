Imports ValmeZo

Namespace Paneles
Partial Public Class PanelSql

    ''' <summary>
    ''' Saves the text to a .sql file the user chooses; offered when the options allow it.
    ''' </summary>
    Public Property GuardarCommand As New Comando(AddressOf Guardar, Function() PermitirGuardar)

    Private PermitirGuardar As Boolean

    Private Sub Guardar()
        Dim archivo = SaveFileDialog.SelectFile(New SaveFileDialogOptions With {.DefaultFileName = Titulo, .Extensions = {FileExtensions.Sql}})
        ' Nothing means the dialog was cancelled.
        If archivo IsNot Nothing Then archivo.WriteText(editor.Text)
    End Sub

    ''' <summary>
    ''' Shows <paramref name="text"/> with the given options and waits until the window is closed.
    ''' </summary>
    Public Shared Sub ShowDialog(text As String, options As PanelSydadexSqlOptions)
        options = If(options, New PanelSydadexSqlOptions)
        Dim panel As New PanelSql(text)
        panel.Titulo = options.Title
        panel.editor.ReadOnly = options.IsReadOnly
        If Not options.Size.IsEmpty Then panel.StartSize = options.Size
        panel.PermitirGuardar = options.AllowSaveFile
        panel.CopiarCommand = If(options.AllowCopy, panel.CopiarCommand, Comando.ComandoDeshabilitado)
        VentanaBase.MostrarVentana(panel)
    End Sub

End Class
End Namespace
