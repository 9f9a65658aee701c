Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Public Class Entornos
    Inherits ObservableCollection(Of Entorno)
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
    Protected Overrides Sub InsertItem(index As Integer, item As Entorno)
        item.Entornos = Me
        MyBase.InsertItem(index, item)
    End Sub

    ''' <summary>
    ''' Adds straight to Items to avoid one notification per item, then raises a single Count change
    ''' and a Reset. Empty input still raises both.
    ''' </summary>
    Public Sub AddRange(ents As IEnumerable(Of Entorno))
        For Each e In ents
            e.Entornos = Me
            Items.Add(e)
        Next
        OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Count"))
        RaiseCollectionChanged() 'esto hace que se recompruebe el reset
    End Sub

    Public Event EntornoActivoCambiado(e As EntornoActivoCambiadoEventArgs)
    Private _EntornoActivo As Entorno
    Public Property EntornoActivo As Entorno
        Get
            Return _EntornoActivo
        End Get
        Set(value As Entorno)
            ' Captures the previous value before overwriting, so the event carries both old and
            ' new.
            Dim ev = New EntornoActivoCambiadoEventArgs(_EntornoActivo, value)
            _EntornoActivo = value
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
    Public Sub Duplicar(e As Entorno)
        Dim dup = e.Duplicar
        MyBase.Add(dup)
    End Sub

    Friend Sub RaiseCollectionChanged()
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    Public Function NuevoEntorno(entorno As Entorno) As Entorno
        MyBase.Add(entorno)
        Return entorno
    End Function

End Class
