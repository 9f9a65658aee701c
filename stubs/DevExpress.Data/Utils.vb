' Stand-in for DevExpress.Utils (DevExpress Utils): the three-state boolean.
Namespace DevExpress.Utils
  Public Enum DefaultBoolean
    [True] = 0
    [False] = 1
    [Default] = 2
  End Enum
End Namespace
