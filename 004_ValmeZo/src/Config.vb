Imports Sydadex.Sql

''' <summary>
''' The configuration in use: the machine's (where the configuration directory is) and the user's
''' common one (connections, servers, environment, language, updates). Each is read from its file
''' the first time it is asked for, and again after Reload.
''' </summary>
Public MustInherit Class Config
    Implements IStatic

    Private Shared ReadOnly Lock As New Object
    Private Shared _Machine As MachineConfiguration
    Private Shared _Common As CommonConfiguration

    Public Shared ReadOnly Property Machine As MachineConfiguration
        Get
            SyncLock Lock
                If _Machine Is Nothing Then
                    Dim f = Files.Machine
                    _Machine = If(If(f?.ExistsNow(), False), f.TrySydadexDeserialize(Of MachineConfiguration)(), Nothing)
                    If _Machine Is Nothing Then _Machine = New MachineConfiguration
                End If
                Return _Machine
            End SyncLock
        End Get
    End Property

    Public Shared ReadOnly Property Common As CommonConfiguration
        Get
            SyncLock Lock
                If _Common Is Nothing Then
                    Dim f = Files.CommonConfiguration
                    _Common = If(If(f?.ExistsNow(), False), f.TrySydadexDeserialize(Of CommonConfiguration)(), Nothing)
                    If _Common Is Nothing Then _Common = New CommonConfiguration
                    _Common.Init()
                End If
                Return _Common
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The environment of the common configuration (credentials, replacements, directories).
    ''' </summary>
    Public Shared Property Environment As IEngineContext
        Get
            Return Common.Environment
        End Get
        Set(value As IEngineContext)
            Common.Environment = value
        End Set
    End Property

    Public Shared ReadOnly Property Servers As IEnumerable(Of RegisteredServer)
        Get
            Return Common.Servers
        End Get
    End Property

    ''' <summary>
    ''' Forgets what was read, so the next use reads the files again (after the machine settings
    ''' change the configuration directory, for instance).
    ''' </summary>
    Public Shared Sub Reload()
        SyncLock Lock
            _Machine = Nothing
            _Common = Nothing
        End SyncLock
    End Sub

End Class
