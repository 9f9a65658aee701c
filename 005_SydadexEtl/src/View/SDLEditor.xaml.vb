' Keeps two forms of one document in step: SQL text, which may carry a YAML header, and the
' SDLObject parsed from it. Setting SQL from outside saves the header and re-parses the text into
' SDLObject. Switching views decides the direction: leaving the SQL view re-parses only when the
' embedded editor reports changes, and any other switch writes SDLObject back out as SQL with the
' saved header. The IsUpdating flag marks the control's own writes, so OnSQLChanged ignores them
' and the two update paths do not trigger each other.
Imports Alternet.Editor.Wpf
Imports DevExpress.Xpf.Gantt
Imports System.ComponentModel
Imports ValmeZo
Imports Sydadex.Sql

Namespace View
Public Class SDLEditor
    Inherits UserControl

    Public Shared ReadOnly EngineContextProperty As DependencyProperty = DependencyProperty.Register(NameOf(EngineContext), GetType(EngineContext), GetType(SDLEditor))
    Public Shared ReadOnly SQLProperty As DependencyProperty = DependencyProperty.Register(NameOf(SQL), GetType(String), GetType(SDLEditor), New FrameworkPropertyMetadata(Sub(ed, e) OnSQLChanged(ed, e)))
    Public Shared ReadOnly ModifiedProperty As DependencyProperty = DependencyProperty.Register(NameOf(Modified), GetType(Boolean), GetType(SDLEditor), New FrameworkPropertyMetadata(Sub(ed, e) OnModifiedChanged(ed, e)))
    ''' <summary>
    ''' The default value makes a new editor start in the SDL view.
    ''' </summary>
    Public Shared ReadOnly SelectedViewProperty As DependencyProperty = DependencyProperty.Register(NameOf(SelectedView), GetType(SDLEditorViews), GetType(SDLEditor), New FrameworkPropertyMetadata(SDLEditorViews.SDL, AddressOf OnSelectedViewChanged))

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The YAML header taken off the SQL text, kept so it can be added back after SDLObject is
    ''' serialized again.
    ''' </summary>
    Private Property Yaml As String
    ''' <summary>
    ''' True while the control writes SQL or SDLObject itself; OnSQLChanged and OnSQLEditorModified
    ''' do nothing while it is set.
    ''' </summary>
    Private IsUpdating As Boolean

#Region "EngineContext"

    Public Property EngineContext() As EngineContext
        Get
            Return GetValue(EngineContextProperty)
        End Get
        Set(ByVal value As EngineContext)
            SetValue(EngineContextProperty, value)
        End Set
    End Property


#End Region

#Region "SQL"

    Public Property [SQL]() As String
        Get
            Return GetValue(SQLProperty)
        End Get
        Set(ByVal value As String)
            SetValue(SQLProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Runs only for SQL set from outside. Setting empty SQL clears the saved header, but
    ''' UpdateSDLObjectFromSQL does nothing on empty text, so SDLObject keeps its last value.
    ''' </summary>
    Private Shared Sub OnSQLChanged(ed As SDLEditor, e As DependencyPropertyChangedEventArgs)
        If Not ed.IsUpdating Then
            If ed.[SQL].IsNullOrEmpty Then
                ed.Yaml = Nothing
            Else
                ed.Yaml = ed.[SQL].YamlHeader
            End If
            ed.UpdateSDLObjectFromSQL()
        End If
    End Sub

#End Region

#Region "Modified"

    Public Property Modified() As Boolean
        Get
            Return GetValue(ModifiedProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ModifiedProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Pushes Modified into the embedded editor's Source only while the SQL view is shown and an
    ''' editor exists. The write is skipped when both values already agree.
    ''' </summary>
    Private Shared Sub OnModifiedChanged(editor As SDLEditor, e As DependencyPropertyChangedEventArgs)
        If editor.SelectedView = SDLEditorViews.SQL Then
            If editor._SQLEditor IsNot Nothing AndAlso editor._SQLEditor.Source.Modified <> editor.Modified Then
                editor._SQLEditor.Source.Modified = editor.Modified
            End If
        End If
    End Sub


#End Region

#Region "SelectedView"

    Public Property SelectedView() As SDLEditorViews
        Get
            Return GetValue(SelectedViewProperty)
        End Get
        Set(ByVal value As SDLEditorViews)
            SetValue(SelectedViewProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Going from SQL to SDL with an unchanged editor keeps the current SDLObject. Any switch whose
    ''' old view is not SQL, such as SDL to SQL, serializes SDLObject into SQL.
    ''' </summary>
    Private Shared Sub OnSelectedViewChanged(ByVal editor As SDLEditor, ByVal e As DependencyPropertyChangedEventArgs)
        If e.OldValue = SDLEditorViews.SQL Then
            If editor._SQLEditor IsNot Nothing AndAlso editor._SQLEditor.Source.Modified Then
                editor.UpdateSDLObjectFromSQL()
            End If
        Else
            editor.UpdateSQLFromSDLObject()
        End If
    End Sub

#End Region

#Region "SDLObject"

    Private Shared ReadOnly SDLObjectPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(SDLObject), GetType(Object), GetType(SDLEditor), New FrameworkPropertyMetadata)
    Public Shared ReadOnly SDLObjectProperty As DependencyProperty = SDLObjectPropertyKey.DependencyProperty


    Public ReadOnly Property SDLObject() As Object
        Get
            Return GetValue(SDLObjectProperty)
        End Get
    End Property

    ''' <summary>
    ''' Does nothing when SDLObject is Nothing, so SQL keeps its text. String.Empty is the fallback
    ''' passed to [Try]. IsUpdating covers both SQL writes, so neither of them re-parses the text.
    ''' </summary>
    Friend Sub UpdateSQLFromSDLObject()
        If SDLObject IsNot Nothing Then
            IsUpdating = True
            SQL = [Try](Function() SydadexConvert.SydadexSerialize(SDLObject), String.Empty)
            SQL = SQL.AddYamleHeader(Yaml)
            IsUpdating = False
        End If
    End Sub

    ''' <summary>
    ''' When deserializing fails, the exception is shown and SDLObject is still set, to Nothing. The
    ''' header is then read again from the current SQL.
    ''' </summary>
    Private Sub UpdateSDLObjectFromSQL()
        If Not SQL.IsNullOrEmpty Then
            IsUpdating = True
            Dim newValue As Object = Nothing
            Try
                newValue = SQL.RemoveYamlHeader.SydadexDeserialize(Of Object)
            Catch ex As Exception
                UserInteraction.Box(ex)
            End Try

            SetValue(SDLObjectPropertyKey, newValue)
            Yaml = SQL.YamlHeader
            IsUpdating = False
        End If
    End Sub

    ''' <summary>
    ''' Sets a new instance of objectType as SDLObject and at once serializes it into SQL, under
    ''' whatever header is saved.
    ''' </summary>
    Friend Sub CreateNewSDLObject(objectType As Type)
        IsUpdating = True
        SetValue(SDLObjectPropertyKey, objectType.Create)
        UpdateSQLFromSDLObject()
        IsUpdating = False
    End Sub

#End Region

    ''' <summary>
    ''' Found in the template only in OnApplyTemplate, so it stays Nothing until then; this is why
    ''' the callbacks check for Nothing before using it.
    ''' </summary>
    Private WithEvents _SQLEditor As EditorSqlTelviZo

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        _SQLEditor = Template.FindName("SQLEditor", Me)
    End Sub

    Public Event SDLChanged As EventHandler
    Private Sub RaiseSDLChanged()
        RaiseEvent SDLChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Changes raised before the control is loaded, or while it is updating itself, do not reach
    ''' Modified.
    ''' </summary>
    Private Sub OnSQLEditorModified(sender As Object, e As EventArgs) Handles _SQLEditor.ModifiedChanged
        If IsLoaded AndAlso Not IsUpdating Then
            Modified = _SQLEditor.Source.Modified
        End If
    End Sub

    Private Sub OnSDLValueChanged(sender As Object, e As EventArgs)
        Modified = True
    End Sub


End Class

End Namespace
