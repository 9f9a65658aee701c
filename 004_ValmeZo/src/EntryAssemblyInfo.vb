''' <summary>
''' The old name of EntryAssembly: the program's assembly, its version and product data (all of
''' them Shared members of EntryAssembly).
''' </summary>
Public MustInherit Class EntryAssemblyInfo
    Inherits EntryAssembly

End Class
