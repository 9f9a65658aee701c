' Backstage tab that saves the bound document to a new location, either locally or on a registered
' server. Setting Document hooks its LocationChanged event to keep CurrentDocumentPath current and
' re-evaluates both save commands. Those commands are enabled only while a document is set. SaveAs
' raises the bubbling BeforeSave event so a handler can cancel; a successful save to a new
' location is recorded on Instances.Current, may lock the file and closes the backstage.
Imports System.Windows
Imports System.Windows.Markup
Imports ValmeZo

Namespace Controls
Public Class RibbonBackstageSaveAsTab
    Inherits DevExpress.Xpf.Ribbon.BackstageTabItem

#Region "Dependency Properties"

    Public Shared ReadOnly DocumentProperty As DependencyProperty =
        DependencyProperty.Register("Document", GetType(Common.ISaveableAs), GetType(RibbonBackstageSaveAsTab), New FrameworkPropertyMetadata(AddressOf OnDocumentPropertyChanged))
    Public Property Document As Common.ISaveableAs
        Get
            Return CType(GetValue(DocumentProperty), Common.ISaveableAs)
        End Get
        Set(ByVal value As Common.ISaveableAs)
            SetValue(DocumentProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Moves the LocationChanged subscription from the old document to the new one, so only the
    ''' current document refreshes the path. It then refreshes the path and command states at once,
    ''' because assigning a document raises no event of its own.
    ''' </summary>
    Private Shared Sub OnDocumentPropertyChanged(rbsat As RibbonBackstageSaveAsTab, e As DependencyPropertyChangedEventArgs)
        If e.NewValue IsNot Nothing Then
            AddHandler DirectCast(e.NewValue, Common.ISaveableAs).LocationChanged, AddressOf rbsat.RefreshCurrentDocumentPath
        End If

        If e.OldValue IsNot Nothing Then
            RemoveHandler DirectCast(e.OldValue, Common.ISaveableAs).LocationChanged, AddressOf rbsat.RefreshCurrentDocumentPath
        End If

        rbsat.RefreshCurrentDocumentPath(Nothing, Nothing)
        rbsat.SaveAsLocalyCommand.RaiseCanExecuteChanged()
        rbsat.SaveAsInRegisteredServerCommand.RaiseCanExecuteChanged()
    End Sub

    ''' <summary>
    ''' Only this class holds the key, so callers can read the path but it is set solely through
    ''' RefreshCurrentDocumentPath.
    ''' </summary>
    Shared ReadOnly CurrentDocumentPathPropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly("CurrentDocumentPath", GetType(String), GetType(RibbonBackstageSaveAsTab), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly CurrentDocumentPathProperty As DependencyProperty = CurrentDocumentPathPropertyKey.DependencyProperty

    Public Property CurrentDocumentPath As String
        Get
            Return CType(GetValue(CurrentDocumentPathProperty), String)
        End Get
        Private Set(ByVal value As String)
            SetValue(CurrentDocumentPathPropertyKey, value)
        End Set
    End Property

    ''' <summary>
    ''' Yields Nothing when there is no document or no location; sender and event arguments are
    ''' ignored, which lets the change callback pass Nothing for both.
    ''' </summary>
    Private Sub RefreshCurrentDocumentPath(sender As Object, e As EventArgs)
        CurrentDocumentPath = Document?.ActualLocation?.Localizator
    End Sub

    ''' <summary>
    ''' Defaults to True and is read by SaveAs only after a save moves the document to a different
    ''' location.
    ''' </summary>
    Public Shared ReadOnly LockFileAfterSaveProperty As DependencyProperty =
        DependencyProperty.Register("LockFileAfterSave", GetType(Boolean), GetType(RibbonBackstageSaveAsTab), New FrameworkPropertyMetadata(True))
    Public Property LockFileAfterSave As Boolean
        Get
            Return CType(GetValue(LockFileAfterSaveProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(LockFileAfterSaveProperty, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The can-execute function keeps the command disabled until Document is set, which SaveAs
    ''' needs because it reads Document directly.
    ''' </summary>
    Private _SaveAsLocalyCommand As Comando =
        New Comando(Sub() SaveAs(SaveAsMode.Local),
                    Function() Document IsNot Nothing)

    Public ReadOnly Property SaveAsLocalyCommand As Comando
        Get
            Return _SaveAsLocalyCommand
        End Get
    End Property

    Private _SaveAsInRegisteredServerCommand As Comando =
        New Comando(Sub() SaveAs(SaveAsMode.RegisteredServer),
                    Function() Document IsNot Nothing)

    Public ReadOnly Property SaveAsInRegisteredServerCommand As Comando
        Get
            Return _SaveAsInRegisteredServerCommand
        End Get
    End Property

    ''' <summary>
    ''' Wraps the routed BeforeSave event so handlers can attach on this tab or on any ancestor it
    ''' bubbles to; the sender argument is not used when raising.
    ''' </summary>
    Public Custom Event BeforeSave As SaveEventHandler
        AddHandler(value As SaveEventHandler)
            MyBase.AddHandler(BeforeSaveEvent, value)
        End AddHandler
        RemoveHandler(value As SaveEventHandler)
            MyBase.RemoveHandler(BeforeSaveEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As SaveEventArgs)
            MyBase.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Shared ReadOnly BeforeSaveEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("BeforeSave", RoutingStrategy.Bubble, GetType(SaveEventHandler), GetType(RibbonBackstageSaveAsTab))

    Public Sub SaveAs(mode As SaveAsMode)
        Dim sea As New SaveEventArgs(BeforeSaveEvent)
        RaiseEvent BeforeSave(Me, sea)
        ' A cancelled save leaves the backstage open; every other path, including a save that
        ' returns False, ends by closing it.
        If sea.Cancel Then Exit Sub

        Dim previousLocation = Document.ActualLocation()
        If Document.SaveAsWpf(mode) Then
            ' The location is captured before saving, so saving to the same place changes neither
            ' the current instance location nor the file lock.
            If Not Document.ActualLocation.IsSameLocation(previousLocation) Then
                Instances.Current.Location = Document.ActualLocation
                If LockFileAfterSave Then
                    Document.ActualLocation.LockFileIfIsLocal()
                End If
            End If
        End If

        Backstage.Close()
    End Sub

End Class

''' <summary>
''' Carries BeforeSave; Cancel starts False and a handler sets it True to stop SaveAs before
''' anything is saved.
''' </summary>
Public Class SaveEventArgs
    Inherits RoutedEventArgs

    Public Sub New(e As RoutedEvent)
        MyBase.New(e)
    End Sub

    Public Property Cancel As Boolean

End Class

End Namespace
