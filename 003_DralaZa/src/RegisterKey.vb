' Gives each derived class static, typed access to one registry key, found from the
' RegistryAttribute on the derived type. A derived property's getter calls GetValue and its setter
' calls SetValue. The calling property's name is both the registry value name and the property
' whose type drives conversion. Reads open the 64-bit view, and writes go through
' Registry.SetValue and are then read back through that view.
Imports Microsoft.Win32
Imports ValmeZo
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices

Public MustInherit Class RegisterKey(Of T)

    ''' <summary>
    ''' Reads and the fallback write use the 64-bit view, so a 32-bit process sees the same values
    ''' as a 64-bit one.
    ''' </summary>
    Private Const View As RegistryView = RegistryView.Registry64

    ''' <summary>
    ''' Each closed type, such as RegisterKey(Of NetFrameworkRegistryKey), has its own Seed, and
    ''' SetValue changes it after every write.
    ''' </summary>
    Shared ReadOnly Property Seed As StringGuid = New StringGuid

    Private Shared Function OpenKey() As RegistryKey
        ' The returned subkey keeps its own handle after the base key is disposed. It is Nothing
        ' when the key does not exist, and the caller disposes it.
        Using baseKey = OpenBase()
            Return baseKey.OpenSubKey(Key)
        End Using
    End Function

    Private Shared Function OpenBase() As RegistryKey
        Return RegistryKey.OpenBaseKey(Hive, View)
    End Function

    Public Shared Sub CreateIfNotExists()
        If Not Exists() Then
            Using baseKey = OpenBase(), createdKey = baseKey.CreateSubKey(Key)
            End Using
        End If
    End Sub

    Private Shared ReadOnly Property RegistryAttribute As RegistryAttribute
        Get
            Return GetType(T).GetAttribute(Of RegistryAttribute)
        End Get
    End Property

    Private Shared ReadOnly Property Hive As RegistryHive
        Get
            Return RegistryAttribute.Hive
        End Get
    End Property

    Private Shared ReadOnly Property Key As String
        Get
            Return RegistryAttribute.Key
        End Get
    End Property

    Private Shared ReadOnly Property FullKey As String
        Get
            ' Only these two hives have a full path, and only SetValue uses it, so a key in
            ' another hive can be read, but writing to it throws.
            If Hive = RegistryHive.LocalMachine Then
                Return $"HKEY_LOCAL_MACHINE\{Key}"
            ElseIf Hive = RegistryHive.CurrentUser Then
                Return $"HKEY_CURRENT_USER\{Key}"
            Else
                Throw New NotImplementedException
            End If
        End Get
    End Property

    Public Shared ReadOnly Property Exists() As Boolean
        Get
            Try
                Using aKey = OpenKey()
                    Return aKey IsNot Nothing
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Public Shared Sub Delete()
        OpenBase.DeleteSubKey(Key)
    End Sub

    Public Shared Function GetStringValue(name As String) As String
        If Exists Then
            Using aKey = OpenKey()
                Return aKey?.GetValue(name)?.ToString
            End Using
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' When a property getter calls this with no argument, name is that property's name, for
    ''' example "Release". The value is read as a string and converted to that property's type, and
    ''' a missing key gives Nothing before conversion.
    ''' </summary>
    Protected Shared Function GetValue(<CallerMemberName> Optional name As String = Nothing) As Object

        Dim value = GetStringValue(name)

        Dim tp = GetType(T).GetPropertyByName(name).PropertyType

        If tp Is GetType(String) Then
            Return value
        ElseIf tp Is GetType(IO.DirectoryInfo) Then
            Return value.TryToDirectoryInfo(Nothing)
        ElseIf tp Is GetType(IO.FileInfo) Then
            Return value.TryToFileInfo()
        Else
            Return value.TrySydadexDeserializeOf(tp)
        End If

    End Function

    Protected Shared Sub SetValue(value As Object, <CallerMemberName> Optional name As String = Nothing)
        Dim valueString As String
        If value Is Nothing Then
            valueString = String.Empty
        ElseIf TypeOf value Is String Then
            valueString = CStr(value)
        ElseIf TypeOf value Is IO.FileSystemInfo Then
            valueString = DirectCast(value, IO.FileSystemInfo).FullName
        Else
            valueString = SydadexConvert.SydadexSerialize(value).EmptyIfNull
        End If
        Registry.SetValue(FullKey, name, valueString, RegistryValueKind.String)

        ' Registry.SetValue follows the process's default view, which can differ from the 64-bit
        ' view read here. If the read-back differs, the value is written again through the 64-bit
        ' view.
        If GetStringValue(name) <> valueString Then
            Using writableKey = OpenBase.OpenSubKey(Key, True)
                writableKey?.SetValue(name, valueString)
            End Using
        End If
        Seed.Change()

    End Sub


End Class
