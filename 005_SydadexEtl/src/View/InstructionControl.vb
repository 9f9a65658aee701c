' Presents an IStatement through a Style loaded from a XAML resource. When Instruction changes, it
' derives FirstSubInstruction for the style to bind. Project is a plain bindable value passed to
' the style, and nothing here reads it.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql

Namespace View
Public Class InstructionControl
    Inherits System.Windows.Controls.Control

    ''' <summary>
    ''' Overrides the default Style, not the Template, so the dictionary must hold a Style keyed by
    ''' this type.
    ''' </summary>
    Shared Sub New()
        Dim dic = New ResourceDictionary With {
            .Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/DiagramTemplates.xaml", UriKind.Absolute)
        }

        StyleProperty.OverrideMetadata(
            GetType(InstructionControl),
            New FrameworkPropertyMetadata(dic(GetType(InstructionControl))))
    End Sub

    Public Shared ReadOnly InstructionProperty As _
        DependencyProperty = DependencyProperty.Register("Instruction", GetType(IStatement), GetType(InstructionControl), New FrameworkPropertyMetadata(AddressOf OnInstructionChanged))
    Public Property Instruction As IStatement
        Get
            Return GetValue(InstructionProperty)
        End Get
        Set(value As IStatement)
            SetValue(InstructionProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Takes the first sub-instruction and unwraps a single level of Blocks when it has exactly one
    ''' child. Example: a Blocks with one child X gives X, and a Blocks with two children stays as
    ''' is. A Nothing Instruction or no sub-instructions gives Nothing.
    ''' </summary>
    Private Shared Sub OnInstructionChanged(ic As InstructionControl, e As DependencyPropertyChangedEventArgs)
        Dim fsi = ic.Instruction?.SubInstrucciones?.FirstOrDefault
        If fsi IsNot Nothing AndAlso fsi.Type = InstructionType.Blocks AndAlso fsi.SubInstrucciones.Count = 1 Then
            fsi = fsi.SubInstrucciones.Single
        End If
        ic.FirstSubInstruction = fsi
    End Sub

    ''' <summary>
    ''' Read-only to callers; only OnInstructionChanged writes it, through the private key.
    ''' </summary>
    Private Shared ReadOnly FirstSubInstructionPropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly("FirstSubInstruction", GetType(IStatement), GetType(InstructionControl), New FrameworkPropertyMetadata())
    Public Shared ReadOnly FirstSubInstructionProperty As DependencyProperty = FirstSubInstructionPropertyKey.DependencyProperty
    Public Property FirstSubInstruction As IStatement
        Get
            Return GetValue(FirstSubInstructionProperty)
        End Get
        Private Set(value As IStatement)
            SetValue(FirstSubInstructionPropertyKey, value)
        End Set
    End Property

    Public Shared ReadOnly ProjectProperty As _
        DependencyProperty = DependencyProperty.Register("Project", GetType(Proyecto), GetType(InstructionControl))
    Public Property Project As Proyecto
        Get
            Return GetValue(ProjectProperty)
        End Get
        Set(value As Proyecto)
            SetValue(ProjectProperty, value)
        End Set
    End Property
End Class

End Namespace
