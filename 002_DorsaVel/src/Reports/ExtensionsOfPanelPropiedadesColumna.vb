Namespace Reports
''' <summary>
''' Métodos auxiliares al acceso a los distintos módulos de configuración de la página de caracetrísticas avanzadas de las columnas.
''' </summary>
Module ExtensionsOfPanelPropiedadesColumna

    ''' <summary>
    ''' Obtiene un módulo en concreto.
    ''' </summary>
    Public Function GetModule(Of T As PanelColumnModuleBase)(panel As PanelColumnProperties) As T
        ' Returns the first module assignable to T, subclasses included, or Nothing when the panel
        ' has none.
        Return panel.Modules.OfType(Of T).FirstOrDefault()
    End Function

End Module
End Namespace
