' Shares knowledge of running program instances through one data file. Reads keep only entries
' whose process still runs and which are not this process; saves write that list back with or
' without the current instance.
Imports Crono.Sql

Public MustInherit Class Instances
    Implements IStatic

    Public Shared ReadOnly Current As New InstanceInfo With {.ProcessId = Process.GetCurrentProcess.Id}

    Private Shared ReadOnly Property File As IO.FileInfo = Files.InstancesData

    Protected Sub New()
    End Sub
    Public Shared ReadOnly Property Others As IEnumerable(Of InstanceInfo)
        Get
            ' Stale entries are filtered out on every read, but the file only changes on a Save
            ' call.
            Return File.TryCronoDeserialize(Of List(Of InstanceInfo)).EmptyIfNull.Where(Function(i) i.Exists And Not i.IsCurrent)
        End Get
    End Property

    Private Shared ReadOnly Property AllInstances As IEnumerable(Of InstanceInfo)
        Get
            Return Others.Attach(Current)
        End Get
    End Property
    Public Shared Sub Save(instances As IEnumerable(Of InstanceInfo))
        Dim s = instances.CronoSerialize
        File.TryGuardarFicheroDeTexto(s)
    End Sub

    Public Shared Sub Save()
        Save(AllInstances)
    End Sub


    Public Shared Sub SaveOthers()
        Save(Others)
    End Sub

    Public Shared Function Find(location As IFileLocation) As InstanceInfo
        If location.IsNullOrEmpty Then
            Return Nothing
        End If
        ' The current instance is included, so a location opened here is also found; the first
        ' match wins.
        Return AllInstances.Where(Function(i) i.Location IsNot Nothing AndAlso i.Location.IsSameLocation(location)).FirstOrDefault
    End Function

End Class
