' Records one running process of this program by its process id and the location it has open.
' Instances persists these records, and assigning Location on the shared current record rewrites
' the instances file.
Imports Crono.Sql
Imports Crono.Sql.SDLAttribute
<SDL("INSTANCE")>
    Public Class InstanceInfo

        Public Property ProcessId As Integer

        Private _Location As IReadableFileLocation
        Public Property Location As IReadableFileLocation
            Get
                Return _Location
            End Get
            Set(value As IReadableFileLocation)
                _Location = value
                ' Reference equality: only the shared Current object saves, so records read back
                ' from the file never write.
                If Me Is Instances.Current Then
                    Instances.Save()
                End If
            End Set
        End Property

        Public Function IsCurrent() As Boolean
            Return ProcessId = Instances.Current.ProcessId
        End Function

        Friend Function Exists() As Boolean
            Try
                Dim p = Process.GetProcessById(ProcessId)
                ' Matching the process name to the entry assembly rules out a reused id that now
                ' belongs to another program; a failed lookup, such as an exited process, counts
                ' as gone.
                Return Not p Is Nothing AndAlso p.ProcessName.EsIgualA(EntryAssembly.AssemblyName)
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
