' Hosts a fixed-height dialog bound, through a Clon data context, to a list of replacements
' exposed as Replacements.
Imports ValmeZo.Language.Literals
Imports Crono.Sql


Namespace Paneles
''' <summary>
''' Lógica de interacción para PanelReplacements.xaml
''' </summary>
Partial Public Class PanelReplacements
    Inherits PanelBase

    Public Property Replacements As List(Of Sql.Replacement)

    Sub New(replacements As List(Of Sql.Replacement))
        MyBase.New(Variable)
        Me.Replacements = replacements
        InitializeComponent()
        StartSize = New System.Windows.Size(360, 200)
        IsHeightSizable = False
        AcceptIconVisible = False
        DataContext = New Clon(Me)
    End Sub
    Public Shared Function Show(replacements As List(Of Sql.Replacement)) As List(Of Sql.Replacement)
        ' The panel edits a CronoClone of the list. The clone is returned only when MostrarVentana
        ' reports acceptance; otherwise the caller gets back its own list object.
        Dim p As New PanelReplacements(replacements.CronoClone)
        If VentanaBase.MostrarVentana(p) Then
            Return p.Replacements
        Else
            Return replacements
        End If
    End Function
End Class
End Namespace
