Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

''' <summary>
''' The environments of a project (Entornos is its old name).
''' </summary>
Public Class EtlEnvironments
    Inherits ObservableCollection(Of EtlEnvironment)
    Public ReadOnly Proyecto As Proyecto

    Public Sub New(p As Proyecto)
        Proyecto = p
        ToList.ForEach(Sub(ent)
                           ent.Entornos = Me
                       End Sub)
    End Sub

    ''' <summary>
    ''' Every item added through Add or Insert gets its back-reference here, which EsEntornoActivo,
    ''' EliminarEntorno, Duplicar and StrategyFile rely on.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, item As EtlEnvironment)
        item.Entornos = Me
        MyBase.InsertItem(index, item)
    End Sub

    ''' <summary>
    ''' Adds straight to Items to avoid one notification per item, then raises a single Count change
    ''' and a Reset. Empty input still raises both.
    ''' </summary>
    Public Sub AddRange(ents As IEnumerable(Of EtlEnvironment))
        For Each e In ents
            e.Entornos = Me
            Items.Add(e)
        Next
        OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Count"))
        RaiseCollectionChanged() 'esto hace que se recompruebe el reset
    End Sub

    Public Event EntornoActivoCambiado(e As EntornoActivoCambiadoEventArgs)
    Private _EntornoActivo As EtlEnvironment
    Public Property EntornoActivo As EtlEnvironment
        Get
            Return _EntornoActivo
        End Get
        Set(value As EtlEnvironment)
            ' Captures the previous value before overwriting, so the event carries both old and
            ' new.
            Dim ev = New EntornoActivoCambiadoEventArgs(_EntornoActivo, value)
            _EntornoActivo = value
            ' The files were parsed, and the engine context built, on the environment that was active.
            Proyecto?.Forget()
            ' Raised even when the same value is set again.
            RaiseCollectionChanged() 'esto hace que se recompruebe el reset
            RaiseEvent EntornoActivoCambiado(ev)
        End Set
    End Property

    ''' <summary>
    ''' White when no environment is active.
    ''' </summary>
    Public Function CurrentBackgroundColor() As Common.NamedColor
        If IsNothing(EntornoActivo) Then
            Return Common.NamedColors.White
        Else
            Return EntornoActivo.BackgroundColor
        End If
    End Function

    ''' <summary>
    ''' The copy goes through Add, so InsertItem sets its back-reference.
    ''' </summary>
    Public Sub Duplicar(e As EtlEnvironment)
        MyBase.Add(e.Duplicar)
    End Sub

    Friend Sub RaiseCollectionChanged()
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    Public Function NuevoEntorno(entorno As EtlEnvironment) As EtlEnvironment
        MyBase.Add(entorno)
        Return entorno
    End Function

End Class

''' <summary>
''' Old name of EtlEnvironments.
''' </summary>
Public Class Entornos
    Inherits EtlEnvironments

    Public Sub New(p As Proyecto)
        MyBase.New(p)
    End Sub
End Class
