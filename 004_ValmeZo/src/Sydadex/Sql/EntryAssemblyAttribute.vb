Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Marks the assembly of the program (EntryAssembly takes its version, product and files from
    ''' it, also when the process was started by another host).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=False)>
    Public NotInheritable Class EntryAssemblyAttribute
        Inherits Attribute
    End Class

End Namespace
