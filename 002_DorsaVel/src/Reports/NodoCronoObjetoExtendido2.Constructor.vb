Imports ValmeZo

Namespace Reports
    Partial Public Class NodoCronoObjetoExtendido2

        ''' <summary>
        ''' A business item of the formula tree: its name (UsableName) goes to the formula panel p on
        ''' double click or drag, its label is the localized name; a folder lists its items as nodes
        ''' of the same kind.
        ''' </summary>
        Public Sub New(bi As ICommonBusinessItem, p As IPanelFormula)
            MyBase.New(bi.UsableName, bi.Icono, p)
            BusinessItem = bi
            Texto = bi.CurrentLocalizedName
            TextoDrop = bi.UsableName
            If bi.Description IsNot Nothing Then ToolTip = bi.Description
            If bi.EsCarpeta Then
                ' A folder is not a formula term: it is opened, not passed.
                ComandoDobleClick = Nothing
            Else
                AutoLeerHijos = True
            End If
            ConstructorNodos = Function(ob) New NodoCronoObjetoExtendido2(DirectCast(ob, ICommonBusinessItem), p)
            ObtenedorHijos = Function() bi.Items
            AddHandler Loaded, Sub() OnLoaded()
            AddHandler Unloaded, Sub() OnUnloaded()
            ' Loaded may never fire under test, so the language handler is attached here instead.
            If CurrentDomain.IsTesting Then OnLoaded()
        End Sub

    End Class
End Namespace
