' Stand-in for the WPF localization libraries (LocalizeDictionary, Loc, ML): a design culture, a "not localized" marker and a markup extension that looks texts up by key.
Imports System.Windows
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://wpflocalization.codeplex.com", "WpfLocalization")>
<Assembly: XmlnsDefinition("http://mindfusion.eu/wpflocalization", "WpfLocalization")>

Namespace WpfLocalization

  ''' <summary>The culture shown in the designer (kept as an attached value).</summary>
  Public NotInheritable Class LocalizeDictionary
    Public Shared ReadOnly DesignCultureProperty As DependencyProperty = DependencyProperty.RegisterAttached("DesignCulture", GetType(String), GetType(LocalizeDictionary), New FrameworkPropertyMetadata(Nothing))
    Public Shared Function GetDesignCulture(element As DependencyObject) As String
      Return element.GetValue(DesignCultureProperty)
    End Function
    Public Shared Sub SetDesignCulture(element As DependencyObject, value As String)
      element.SetValue(DesignCultureProperty, value)
    End Sub
  End Class

  ''' <summary>Marks an element whose texts are not to be localized.</summary>
  Public NotInheritable Class Loc
    Public Shared ReadOnly HiddenProperty As DependencyProperty = DependencyProperty.RegisterAttached("Hidden", GetType(Boolean), GetType(Loc), New FrameworkPropertyMetadata(False))
    Public Shared Function GetHidden(element As DependencyObject) As Boolean
      Return CBool(element.GetValue(HiddenProperty))
    End Function
    Public Shared Sub SetHidden(element As DependencyObject, value As Boolean)
      element.SetValue(HiddenProperty, value)
    End Sub
    ''' <summary>Where the texts come from; when Nothing, application resources with the key are used.</summary>
  End Class

  ''' <summary>Where localized texts come from, and the properties set from keys (so they can be set again after the culture changes).</summary>
  Public NotInheritable Class LocalizationManager
    ''' <summary>The resource manager of the texts; when Nothing, string resources of the application are used.</summary>
    Public Shared Property ResourceManager As System.Resources.ResourceManager
    Private Shared ReadOnly Targets As New List(Of (Target As WeakReference(Of DependencyObject), [Property] As DependencyProperty, Key As String))

    ''' <summary>The text of a key in the current UI culture, or the key itself when there is none.</summary>
    Public Shared Function GetText(key As String) As String
      If String.IsNullOrEmpty(key) Then Return String.Empty
      Dim text = ResourceManager?.GetString(key, Globalization.CultureInfo.CurrentUICulture)
      If text Is Nothing Then text = TryCast(Application.Current?.TryFindResource(key), String)
      Return If(text, key)
    End Function

    Friend Shared Sub Register(target As DependencyObject, [property] As DependencyProperty, key As String)
      SyncLock Targets
        Targets.Add((New WeakReference(Of DependencyObject)(target), [property], key))
      End SyncLock
    End Sub

    ''' <summary>Sets every registered property again from its key (after the culture or the texts changed).</summary>
    Public Shared Sub UpdateValues()
      Dim live As New List(Of (DependencyObject, DependencyProperty, String))
      SyncLock Targets
        Targets.RemoveAll(Function(t)
                            Dim o As DependencyObject = Nothing
                            If Not t.Target.TryGetTarget(o) Then Return True
                            live.Add((o, t.Property, t.Key))
                            Return False
                          End Function)
      End SyncLock
      For Each t In live
        Dim o = t.Item1
        Dim p = t.Item2
        Dim k = t.Item3
        If o.Dispatcher.CheckAccess() Then
          o.SetValue(p, GetText(k))
        Else
          o.Dispatcher.BeginInvoke(Sub() o.SetValue(p, GetText(k)))
        End If
      Next
    End Sub
  End Class

  ''' <summary>The text of a key (through LocalizationManager); the target property is registered so UpdateValues can refresh it.</summary>
  <MarkupExtensionReturnType(GetType(String))>
  Public Class MLExtension
    Inherits MarkupExtension
    Public Sub New()
    End Sub
    Public Sub New(key As String)
      Me.Key = key
    End Sub
    <ConstructorArgument("key")>
    Public Property Key As String
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
      Dim pvt = TryCast(serviceProvider?.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
      Dim target = TryCast(pvt?.TargetObject, DependencyObject)
      Dim prop = TryCast(pvt?.TargetProperty, DependencyProperty)
      If target IsNot Nothing AndAlso prop IsNot Nothing AndAlso Not String.IsNullOrEmpty(Key) Then LocalizationManager.Register(target, prop, Key)
      Return LocalizationManager.GetText(Key)
    End Function
  End Class

End Namespace
