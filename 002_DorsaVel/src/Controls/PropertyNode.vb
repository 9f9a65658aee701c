' Tree node for one property of an owner object. Setting either Property or Owner reads the
' property's value from the owner into Instance and picks an editor from the value's type.
' Enumerable properties without Sdl get one InstanceNode child per element; otherwise the children
' are whatever the base builds. Each child PropertyNode reads its property from this node's
' Instance. Editor edits re-run the read and raise a change on the root node.
Imports System.Windows
Imports System.Reflection
Imports ValmeZo.Language
Imports System.ComponentModel
Imports ValmeZo
Imports Crono.Sql
Imports System.Runtime.InteropServices
Imports System.Windows.Controls

Namespace Controls
    Public Class PropertyNode
        Inherits InstanceNode

        Public Shared ReadOnly PropertyProperty As DependencyProperty

        Public Overloads Property [Property] As PropertyInfo
            Get
                Return GetValue(PropertyProperty)
            End Get
            Set(value As PropertyInfo)
                SetValue(PropertyProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' If Property or Owner is missing, val stays Nothing, so Instance is cleared. When the
        ''' property still returns the same object, the children are regenerated directly instead of
        ''' reassigning Instance.
        ''' </summary>
        Private Overloads Shared Sub OnValueChanged(pn As PropertyNode, e As DependencyPropertyChangedEventArgs)
            Dim val As Object = Nothing
            If pn.Property IsNot Nothing AndAlso pn.Owner IsNot Nothing Then
                val = pn.Property.GetValue(pn.Owner)
                pn.UpdateEditor()
            End If

            If pn.Instance Is val Then
                pn.GenerateChildren()
            Else
                pn.Instance = val
            End If
        End Sub

        Protected Overrides Sub OnEditorValueChanged(obj As Object, e As PropertyChangedEventArgs)
            ' SDLPropertyEditor edits are also followed through its Text property. OnValueChanged
            ' does not read its event argument, so Nothing is passed.
            If (e.PropertyName = "Value") Or (TypeOf Editor Is SDLPropertyEditor AndAlso e.PropertyName = "Text") Then
                OnValueChanged(Me, Nothing)
                RaiseObjectChangedOnRootNode(Me)
            End If
        End Sub

        Shared Sub New()
            PropertyProperty = DependencyProperty.Register("Property", GetType(PropertyInfo), GetType(PropertyNode), New PropertyMetadata(AddressOf OnValueChanged))
            InitializeResource()
            IconProperty.OverrideMetadata(GetType(PropertyNode), New FrameworkPropertyMetadata(Recursos.BitmapImage("/Resources/img/16x16/build.png")))
            ' Owner changes share the Property callback, so a node given Property first and Owner
            ' second re-reads once both exist.
            OwnerProperty.OverrideMetadata(GetType(PropertyNode), New FrameworkPropertyMetadata(AddressOf OnValueChanged))
        End Sub

        Protected Overrides Sub UpdateEditor()
            UpdateEditor(False)
        End Sub

        Private Overloads Sub UpdateEditor(force As Boolean)
            If Owner IsNot Nothing AndAlso [Property] IsNot Nothing Then
                Dim val = [Property].GetUnderlyingItem(Owner)

                ' The editor follows the runtime type of the value and falls back to the declared
                ' type when the value is Nothing; for example, an Object property holding a String
                ' gets the String editor.
                Dim t As Type = If(val?.GetType, [Property]?.PropertyType)

                Dim editorType = t.GetEditorType

                ' The editor is rebuilt only when its type changes or when forced, and it is
                ' cleared when no editor type exists.
                If force Or editorType IsNot Editor?.GetType Then
                    SetValue(EditorPropertyKey, If(editorType IsNot Nothing, editorType.InvokeConstructor(New Object() {[Property], Owner, Me}), Nothing))
                End If
            End If
        End Sub

        Friend Overloads Sub ForceUpdateEditor()
            UpdateEditor(True)
        End Sub

        Protected Overrides Sub GenerateChildren()
            Try
                If [Property].IsGenericEnumerable AndAlso Not [Property].PropertyType.HasSdl Then
                    Items.Clear()
                    ' Elements become InstanceNodes owned by the collection itself, not by this
                    ' node's owner.
                    If Instance IsNot Nothing Then
                        For Each val As Object In DirectCast(Instance, IEnumerable)
                            Dim n = New InstanceNode() With {
                                .DisplayMode = DisplayMode,
                                .ParentNode = Me,
                                .Instance = val,
                                .Owner = Instance
                            }

                            n.BindEngineContextFromParent(Me)

                            Items.Add(n)
                        Next
                    End If
                Else
                    If Instance IsNot Nothing Then
                        MyBase.GenerateChildren()
                    Else
                        Items.Clear()
                    End If
                End If
            Catch ex As Exception
                ' Failures are reported later through the dispatcher, with the property name,
                ' rather than being thrown to the caller.
                Dispatcher.BeginInvoke(Sub() UserInteraction.Box(String.Format(Literals.CouldNotGenerateSDLViewOfParameterBetweenQuotes, [Property]?.Name), ex))
            End Try
        End Sub

        Protected Overrides Function CreateChild(prop As PropertyInfo) As InstanceNode
            Dim n = New PropertyNode() With {
                .DisplayMode = DisplayMode,
                .ParentNode = Me,
                .[Property] = prop,
                .Owner = Instance
            }

            n.BindEngineContextFromParent(Me)

            Return n
        End Function
    End Class
End Namespace
