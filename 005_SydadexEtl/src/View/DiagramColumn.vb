' Shows one column of a diagram table as its alias plus an icon chosen from its expression. Text
' and icon are recomputed whenever Column changes, and the shared constructor gives every instance
' an image size of 16 and KeepImageSpace True.
Imports System.Windows
Imports System.Windows.Media
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Controls
Imports DorsaVel.Recursos

Namespace View
Public Class DiagramColumn : Inherits ImagenConTexto

    Public Shared ReadOnly ColumnProperty As DependencyProperty = DependencyProperty.Register(NameOf(Column), GetType(ISydadexColumn), GetType(DiagramColumn), New FrameworkPropertyMetadata(AddressOf OnColumnChanged))
    Public Property Column As ISydadexColumn
        Get
            Return GetValue(ColumnProperty)
        End Get
        Set(value As ISydadexColumn)
            SetValue(ColumnProperty, value)
        End Set
    End Property

    Private Shared Sub OnColumnChanged(dc As DiagramColumn, e As DependencyPropertyChangedEventArgs)
        dc.Text = dc.Column?.Alias
        Dim exp As IExpression = dc.Column?.Expression
        If exp Is Nothing Then
            dc.ImageSource = Nothing
        Else
            ' A measure whose lowercased SQL contains sum(, such as SUM(amount), gets the
            ' greyscale summary icon; any other measure gets the function icon, and a non-measure
            ' expression leaves ImageSource as it was.
            If exp.IsMeasure Then
                If exp.SydadexSql.ToLower.Contains("sum(") Then
                    dc.ImageSource = DXFunctions.LoadGreyScaleDxImage("Data", "Summary_16x16.png")
                Else
                    dc.ImageSource = BitmapImage("/Resources/img/16x16/function.png")
                End If
            End If
        End If
    End Sub

    Shared Sub New()
        ImagenConTexto.ImageSizeProperty.OverrideMetadata(GetType(DiagramColumn), New FrameworkPropertyMetadata(CDbl(16)))
        ImagenConTexto.KeepImageSpaceProperty.OverrideMetadata(GetType(DiagramColumn), New FrameworkPropertyMetadata(True))
    End Sub

End Class
End Namespace
