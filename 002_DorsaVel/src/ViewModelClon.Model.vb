Partial Public Class ViewModelClon(Of T)
    ''' <summary>The model the ModelProperty properties of the view are loaded from and saved to.</summary>
    Public Property Model As T
End Class
