' Stand-in for DevExpress WPF: helper that registers the dependency properties of the stand-in controls.
Namespace DevExpress.Xpf.Core.Native
  Friend Module DP
    Friend Function Reg(name As String, t As Type, owner As Type, Optional def As Object = Nothing) As DependencyProperty
      If def Is Nothing AndAlso t.IsValueType Then def = Activator.CreateInstance(t)
      Return DependencyProperty.Register(name, t, owner, New FrameworkPropertyMetadata(def))
    End Function
    Friend Function Att(name As String, t As Type, owner As Type, Optional def As Object = Nothing) As DependencyProperty
      If def Is Nothing AndAlso t.IsValueType Then def = Activator.CreateInstance(t)
      Return DependencyProperty.RegisterAttached(name, t, owner, New FrameworkPropertyMetadata(def))
    End Function
  End Module
End Namespace
