' Base class for command-line tools whose commands are the class's methods carrying a
' DescriptionAttribute. ExecuteAndTryUpdate calls Execute, which stores the arguments, prints the
' version and appends a log line before ExecuteCommand takes the first argument as the command
' name. A matching method either runs with the remaining arguments or, when it carries
' ConsoleProgramAttribute, names a nested ConsoleProgram that receives those arguments and repeats
' the lookup. A nested program keeps Parent and ParentMethod, which ToolName uses to build the
' usage prefix and ShowVersionInfo uses to print the banner only once.
Imports ValmeZo.Language.Literals
Imports System.IO
Imports Sydadex.Sql
Imports System.Text
Imports System.Reflection

Public MustInherit Class ConsoleProgram

    ''' <summary>
    ''' Set only for nested programs created by ExecuteCommand; Nothing marks the top-level program.
    ''' </summary>
    Private Property Parent As ConsoleProgram
    Private Property ParentMethod As MethodInfo

    Public Property Arguments As IEnumerable(Of String)

    ''' <summary>
    ''' Returns Execute's exit code, or 1 when it throws. An update is attempted even after a failure,
    ''' except in development builds.
    ''' </summary>
    Public Function ExecuteAndTryUpdate(args As IEnumerable(Of String)) As Integer
        Dim result = 0
        Try
            result = Execute(args)
        Catch ex As Exception
            ConsoleOutput.WriteLineError(ex.EfectiveMessage)
            result = 1
        Finally
            If Not EntryAssembly.IsDevelopment Then
                TryUpdate()
            End If
        End Try

        Return result
    End Function

    Public Function Execute(args As IEnumerable(Of String)) As Integer
        ' Arguments must be stored before SaveLog, which writes them into the log line.
        Arguments = args.ToList

        ShowVersionInfo()
        SaveLog()

        Return ExecuteCommand(args)
    End Function

    Private Function ExecuteCommand(args As IEnumerable(Of String)) As Integer
        ' Stays 1 whenever help is shown instead of a command, so an unknown or missing command
        ' reports failure.
        Dim result = 1
        Dim command = args.FirstOrDefault
        ' Example: arguments "db restore x" give command "db" and pass "restore x" on to the
        ' method or nested program.
        args = args.Skip(1).ToList

        Dim method = GetMethod(command, args)

        If method Is Nothing And command IsNot Nothing Then
            ConsoleOutput.WriteLineError($"{UnknownArgumentColon} {command}")
            Help()
        ElseIf method Is Nothing Then
            Help()
        ElseIf method.HasAttribute(Of ConsoleProgramAttribute) Then
            'Find its class and run once more with 'ExecuteCommand'
            Dim innerProgram As ConsoleProgram = method.GetAttribute(Of ConsoleProgramAttribute).ConsoleProgramType.InvokeConstructor
            ' The nested program gets ExecuteCommand rather than Execute, so the version banner
            ' and log line are not repeated.
            innerProgram.Parent = Me
            innerProgram.ParentMethod = method

            result = innerProgram.ExecuteCommand(args)
        Else
            result = ExecuteMethod(method, args)
        End If

        Return result
    End Function

    Public Function ExecuteMethod(method As MethodInfo, args As IEnumerable(Of String)) As Integer
        'Si no hay suficientes argumentos, llena los que falten con sus valores por defecto AL FINAL
        Dim argsToAdd = (method.GetParameters.Count - args.EmptyIfNull.Count).Range(0).Select(Function(i) Missing.Value)
        Dim values = args.Cast(Of Object).Concat(argsToAdd)

        Dim result = 0

        Try
            ' Padded parameters receive their declared optional defaults.
            method.Invoke(Me, values.ToArray)
        Catch ex As Exception
            ConsoleOutput.WriteLineError(ex.EfectiveMessage)
            result = 1
        End Try

        Return result
    End Function

    Public Function GetMethod(command As String, Optional args As IEnumerable(Of String) = Nothing) As MethodInfo
        ' Several methods may share a name; the first whose parameter count fits the arguments is
        ' chosen.
        Dim methods = Me.Methods.Where(Function(m) m.Name.EsEquivalente(command))

        For Each method In methods
            Dim ParametersCount = method.GetParameters.Count
            Dim OptionalParameters = method.GetParameters.Where(Function(p) p.IsOptional).Count

            ' A method that opens a nested program matches regardless of argument count, since the
            ' arguments belong to the nested program.
            If method.HasAttribute(Of ConsoleProgramAttribute) Then
                Return method
            ElseIf args.EmptyIfNull.Count.IsBetween(ParametersCount - OptionalParameters, ParametersCount) Then
                Return method
            End If
        Next

        Return Nothing
    End Function

    Public Function Methods() As IEnumerable(Of MethodInfo)
        Return Me.GetType.GetMethodsWithAttribute(Of DescriptionAttribute)()
    End Function

    Public Function HelpText() As String
        Dim builder As New StringBuilder

        builder.AppendLine()
        builder.AppendLine(String.Format(UsageModeColonParameterCommand, ToolName))
        builder.AppendLine()
        builder.AppendLine(WhereCommandIsOneOfTheFollowingColon)
        builder.AppendLine()

        For Each metodo In Methods()
            ' For methods that open a nested program no parameters are listed; only the lowercased
            ' name and description are shown.
            Dim parameters = metodo.GetParameters.Where(Function(p) Not metodo.HasAttribute(Of ConsoleProgramAttribute))

            Dim ls As New List(Of String)({metodo.Name.ToLower})
            ' Optional parameters are marked with an asterisk, e.g. "copy <source> <target*>".
            ls.AddRange(parameters.Select(Function(p) $"<{p.Name}{If(p.IsOptional, "*", "")}>"))

            Dim strparameters = ls.Join(" ")

            builder.AppendLine(String.Format("{0}: {1}", strparameters, metodo.DescriptionAttribute).Tabulado)
        Next

        Return builder.ToString
    End Function

    Private Function ToolName() As String
        If Parent Is Nothing Then
            ' Top-level name is the entry assembly's file name without extension; nested programs
            ' append each lowercased parent method name, e.g. "tool db".
            Return Me.GetType.Assembly.Location.ToFileInfo.NameWithoutExtension
        Else
            Return $"{Parent.ToolName()} {ParentMethod.Name.ToLower}"
        End If
    End Function

    Public Sub ShowVersionInfo()
        If Parent Is Nothing Then
            Dim version = $"{Me.GetType.AssemblyVersion.DisplayString} ({Device.RunningProcessorArchitecture.DescriptionAttribute})"
            ConsoleOutput.WriteLineYellow($"{Me.GetType.Assembly.AssemblyProduct} {version}")
            ConsoleOutput.WriteLine("")
        End If
    End Sub

    Public Overridable Sub Help()
        ConsoleOutput.WriteLine(HelpText())
    End Sub

    Public Sub TryUpdate()
        Dim u As UpdateInfo = EntryAssembly.LocalUpdateInfo

        If u Is Nothing Then
            ConsoleOutput.WriteLineError(TheUpdateInformationUPDATEBetweenParenthesesWasNotLocated)
            Exit Sub
        End If

        Dim onlineRelease = Audit.GetLastReleaseItemFromDatabase(u.ReleaseName)
        Dim latestVersion As Version = onlineRelease?.SystemVersion

        ' Only releases flagged for immediate update and published in Nuget mode are updated here;
        ' the others just return after the lookup.
        If u.ImmediateUpdate And u.ReleaseMode = ReleaseMode.Nuget Then
            If latestVersion Is Nothing Then
                ConsoleOutput.WriteLineError(CouldNotCheckForUpdates)
                Exit Sub
            End If

            If latestVersion.IsGreaterThan(EntryAssembly.CurrentVersion) Then
                Dim text = {EntryAssembly.CurrentVersion.DisplayString, latestVersion.DisplayString}.JoinSpace.Entreparentesis
                ConsoleOutput.WriteLineWhite({UpdateStarts, text}.JoinSpace)

                Dim info As New ProcessStartInfo With {
                    .FileName = "dotnet.exe"
                }: info.Arguments = $"tool update {u.ReleaseName} --global --no-cache"
                ConsoleOutput.WriteLineWhite($"{info.FileName} {info.Arguments}")

                ' The update runs as a separate dotnet process that is not waited for; Dispose
                ' only releases this handle.
                Dim p As New Process With {
                    .StartInfo = info
                }: p.Start()
                p.Dispose()
            End If
        End If
    End Sub

    Public Sub SaveLog()
        If SydadexDirectories.BakDirectory.Exists Then
            ' The line holds a timestamp, the executable path and the arguments, with arguments
            ' containing a space passed through EntrecomillaDoble.
            Dim key = $"{Date.Now.ToIsoFormatWithTime} {ExeFile.FullName.EntrecomillaDoble} {EmptyIfNull(Arguments).Select(Function(a) If(a.Contains(" "), a.EntrecomillaDoble, a)).JoinSpace}"

            ' Appending is retried through TryInvokeManyTimes, so a log file briefly locked by
            ' another run does not fail the command at once.
            Call New Action(Sub() GeneralLogFile.Addline(key)).TryInvokeManyTimes(3, 2500)
        End If
    End Sub

    Public Function ExeFile() As FileInfo
        Dim dll = EntryAssembly.File
        ' Prefers an .exe beside the entry assembly's file, falling back to the assembly file
        ' itself.
        Dim exe = dll.ChangeExtension(".exe")

        If exe.Exists Then
            Return exe
        Else
            Return dll
        End If
    End Function

    Public Function GeneralLogFile() As FileInfo
        Return SydadexDirectories.BakDirectory.Combine("SydadexConsoleProgram.log").CreateIfNotExists
    End Function

End Class
