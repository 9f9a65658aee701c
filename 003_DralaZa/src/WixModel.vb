' Holds the settings of one installer package and turns them into a WiX source document. Callers
' fill the properties, the InstallDir tree, Shortcuts and Keys, and then call XDocument. XDocument
' builds the Product element in the order WiX expects: the directory layout, then one component
' per file, the shortcut and registry components, the UI and upgrade rules, and finally a single
' feature that references every component by Id. InstallDir must be set before XDocument or
' DirectorioPadreId is called. Executable must be set while LaunchApplicationOnFinish is left at
' its default of True.
Imports ValmeZo
Imports Sydadex.Sql


Public Class WixModel
    Public Property ProductName As String
    Public Property Manufacturer As String
	Public Property UpgradeCode As String
	Public Property Keywords As String
	''' <summary>
	''' Untyped, so it holds an Object that the Package literal writes as its Comments attribute.
	''' </summary>
	Public Property Comment
	Public Property Version As String = Version3(New Version(1, 1, 2))

	Public Property Language As String = "1033"
	Public Property CodePage As String = "1252"

	Public Property LaunchApplicationOnFinish As Boolean = True
	Public Property PerMachine As Boolean = False

	Public ProductDescription As String
	Public Property UiDialogSet As String = "WixUI_Minimal"

    Public Property InstallDir As WixDirectory
    Public Property DirectoryInfo As IO.DirectoryInfo
	Public Property DocumentExtensions As IEnumerable(Of DocumentExtension)

	Public Property Executable As WixFile

	Public Property InstallDirName As String
	Public ReadOnly Property NotOverwriteFiles As New List(Of String)

	Public ReadOnly Keys As New List(Of WixRegistryKey)

	Friend IdsUtilizados As New List(Of String)

	Public Property Shortcuts As New List(Of WixShortcut)
	Public ReadOnly Property VirtualDirGuid As String
		Get
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property DirectorioPadreId As String
		Get
			' Single throws unless the install directory has exactly one child directory.
			Return Me.InstallDir.Directories.Single.Id
		End Get
	End Property

	Public Function FindWixFile(filename As String) As WixFile
        ' SingleOrDefault gives Nothing when no file has this exact name, and throws when more
        ' than one does.
        Return Me.InstallDir.AllFiles.Where(Function([file]) [file].Name = filename).SingleOrDefault
    End Function

	Public ReadOnly Property InstallScope As String
		Get
			' A per-user package gets Nothing here. A VB XML literal leaves out an attribute whose
			' embedded value is Nothing, so Package then carries no InstallScope.
			Return If(PerMachine, "perMachine", Nothing)
		End Get
	End Property

	Public Property TieneBitmapsWix As Boolean

    Public Function XDocument() As XDocument
        Dim ns As XNamespace = "http://schemas.microsoft.com/wix/2006/wi"
        Dim wix As New XElement(ns + "Wix")

        ' Each chained AddElement call returns the appended element, so the next children hang off
        ' the Product element instead of the Wix root.
        Dim product = wix.AddElement(<Product Id="*" Name=<%= ProductName %> UpgradeCode=<%= UpgradeCode %> Language=<%= Language %> Codepage=<%= CodePage %> Version=<%= Version %> Manufacturer=<%= Manufacturer %>/>, ns)

        product.AddElement(<Package Id="*" Keywords=<%= Keywords %> Description=<%= ProductDescription %> Comments=<%= Comment %> Manufacturer=<%= Manufacturer %> Languages=<%= Language %> SummaryCodepage=<%= CodePage %> InstallerVersion="100" Compressed="yes" InstallScope=<%= InstallScope %>/>, ns)

        product.AddElement(<Media Id="1" Cabinet="Sample.cab" EmbedCab="yes" DiskPrompt="CD-ROM #1"/>, ns)

        product.AddElement(<Property Id="DiskPrompt" Value=<%= Manufacturer %>/>, ns)

        Dim directoryTarget = product.AddElement(<Directory Id="TARGETDIR" Name="SourceDir"/>, ns)

        Dim programFiles = directoryTarget.AddElement(<Directory Id="ProgramFilesFolder" Name="PFiles"/>, ns)

        ' DirectoryOf mirrors the whole InstallDir tree under Program Files\Manufacturer. The
        ' DirectoryRef loop below relies on these nested Directory Ids.
        programFiles.AddElement(<Directory Id="ManufacturerFolder" Name=<%= Manufacturer %>/>, ns).AddElement(DirectoryOf(InstallDir, ns))

        Dim programMenuFolder = directoryTarget.AddElement(<Directory Id="ProgramMenuFolder" Name="Programs"/>, ns)

        programMenuFolder.AddElement(<Directory Id="ProgramMenuDir" Name=<%= Manufacturer %>/>, ns)

        directoryTarget.AddElement(<Directory Id="DesktopFolder" Name="Desktop"/>, ns)

        Dim component As XElement
        Dim feature As XElement

        For Each directory As WixDirectory In InstallDir.AllDirectories
            Dim directoryRef = product.AddElement(<DirectoryRef Id=<%= directory.Id %>/>, ns)

            For Each [file] In directory.Files
                ' The component Id equals the file Id. The ComponentRef loop over AllFiles near
                ' the end depends on this to put each file into the feature.
                Dim fileComponent = directoryRef.AddElement(<Component Id=<%= [file].Id %> Guid="*" NeverOverwrite=<%= [file].NeverOverwrite %>/>, ns)

                fileComponent.AddElement(<File Id=<%= [file].Id %> Name=<%= [file].Name %> DiskId="1" Source=<%= [file].Source %> DefaultVersion=<%= Version %> KeyPath="yes"/>, ns)

                If [file].HasDocumentExtensions Then
                    For Each docExtension In [file].DocumentExtensions
                        Dim progId = fileComponent.AddElement(<ProgId Id=<%= docExtension.Id %> Description=<%= docExtension.Description %>/>, ns)

                        If docExtension.HasIcon Then
                            progId.AddAttribute("Icon", docExtension.IconId)
                        End If

                        ' The content type comes from the extension text. For example, extension
                        ' "abc" gives "application/abc".
                        Dim extension = progId.AddElement(<Extension Id=<%= docExtension.Extension %> ContentType=<%= String.Format("application/{0}", docExtension.Extension) %>/>, ns)

                        ' The quoted "%1" passes the opened document's path to the target file,
                        ' even when that path contains spaces.
                        extension.AddElement(<Verb Id="open" Command="Open" TargetFile=<%= [file].Id %> Argument='"%1"'/>, ns)
                    Next
                End If
            Next
        Next

        ' Shortcuts need a component with a key path. An HKCU registry value supplies it, because
        ' a shortcut cannot serve as the key path itself.
        component = product.AddElement(<DirectoryRef Id="ProgramMenuDir"/>, ns).AddElement(<Component Id="StartMenuShortcuts" Guid="*" NeverOverwrite="no"/>, ns)

        For Each shortcut In Shortcuts
            ' The executable's Hash keeps shortcut Ids unique. The Icon attribute names an Icon
            ' element that is emitted with the same Id after the feature.
            component.AddElement(<Shortcut Id=<%= String.Format("startmenu_{0}", shortcut.Executable.Hash) %> Directory="ProgramMenuDir" Name=<%= shortcut.ProductName %> Target=<%= String.Format("[#{0}]", shortcut.Executable.Id) %> WorkingDirectory="INSTALLDIR" Icon=<%= shortcut.Executable.Name %> IconIndex="0"/>, ns)
        Next

        component.AddElement(<RemoveFolder Id="ProgramMenuDir" On="uninstall"/>, ns)
        component.AddElement(<RegistryValue Root="HKCU" Key="Software\[Manufacturer]\[ProductName]\StartMenuShortcuts" Type="string" Value="1" KeyPath="yes"/>, ns)

        component = product.AddElement(<DirectoryRef Id="DesktopFolder"/>, ns).AddElement(<Component Id="DesktopShortcuts" Guid="*" NeverOverwrite="no"/>, ns)

        For Each shortcut In Shortcuts
            component.AddElement(<Shortcut Id=<%= String.Format("desktop_{0}", shortcut.Executable.Hash) %> Directory="DesktopFolder" Name=<%= shortcut.ProductName %> Target=<%= String.Format("[#{0}]", shortcut.Executable.Id) %> WorkingDirectory="INSTALLDIR" Icon=<%= shortcut.Executable.Name %> IconIndex="0"/>, ns)
        Next

        component.AddElement(<RegistryValue Root="HKCU" Key="Software\[Manufacturer]\[ProductName]\DesktopShortcuts" Type="string" Value="1" KeyPath="yes"/>, ns)

        If Keys.Count <> 0 Then
            ' This component is created only when there are keys, and the matching ComponentRef
            ' below uses the same non-empty condition. Without that, the reference would point at
            ' nothing.
            component = product.AddElement(<DirectoryRef Id="TARGETDIR"/>, ns).AddElement(<Component Id="RegistryEntries"/>, ns)

            For Each registryKey In Keys
                Dim keyElement = component.AddElement(<RegistryKey Root=<%= registryKey.Root %> Key=<%= registryKey.Key %> Action=<%= registryKey.Action %>/>, ns)

                For Each registryValue In registryKey.Values
                    keyElement.AddElement(<RegistryValue Type=<%= registryValue.Type %> Name=<%= registryValue.Name %> Value=<%= registryValue.Value %>/>, ns)
                Next
            Next
        End If

        ' Both this property and the shortcut WorkingDirectory name INSTALLDIR, which no literal
        ' here declares. That Id has to come from a directory in the InstallDir tree.
        product.AddElement(<Property Id="WIXUI_INSTALLDIR" Value="INSTALLDIR"/>, ns)

        product.AddElement(<UIRef Id=<%= UiDialogSet %>/>, ns)

        If LaunchApplicationOnFinish Then
            ' The [#Id] form is resolved to the installed path of that file. For example, Id
            ' "app_exe" becomes "[#app_exe]".
            product.AddElement(<Property Id="WixShellExecTarget" Value=<%= String.Format("[#{0}]", Executable.Id) %>/>, ns)
            product.AddElement(<CustomAction Id="LaunchApplication" BinaryKey="WixCA" DllEntry="WixShellExec" Impersonate="yes"/>, ns)
            product.AddElement(<Property Id="WIXUI_EXITDIALOGOPTIONALCHECKBOX" Value="1"/>, ns)

            Dim ui = product.AddElement(<UI/>, ns)

            ' The text is the Publish condition. The application runs only when the exit checkbox
            ' is ticked and this is a first install, not a maintenance run.
            ui.AddElement(<Publish Dialog="ExitDialog" Control="Finish" Event="DoAction" Value="LaunchApplication"/>, ns).AddText("WIXUI_EXITDIALOGOPTIONALCHECKBOX = 1 and NOT Installed")
        End If

        If TieneBitmapsWix Then
            product.AddElement(<WixVariable Id="WixUIBannerBmp" Value="WixUIBannerBmp.jpg"/>, ns)
            product.AddElement(<WixVariable Id="WixUIDialogBmp" Value="WixUIDialogBmp.jpg"/>, ns)
        End If

        product.AddElement(<WixVariable Id="WixUILicenseRtf" Value="eula.rtf"/>, ns)

        ' The range runs from 0.0.0 inclusive to the current Version exclusive. An installed older
        ' version sets OLDERVERSIONBEINGUPGRADED, while the same version is not matched.
        product.AddElement(<Upgrade Id=<%= UpgradeCode %>/>, ns).AddElement(<UpgradeVersion Minimum="0.0.0" IncludeMinimum="yes" Maximum=<%= Version %> IncludeMaximum="no" Property="OLDERVERSIONBEINGUPGRADED"/>, ns)

        ' Older products are removed only after InstallExecute, so the new files are already in
        ' place first.
        product.AddElement(<InstallExecuteSequence/>, ns).AddElement(<RemoveExistingProducts After="InstallExecute"/>, ns)

        feature = product.AddElement(<Feature Id="Complete" Level="1"/>, ns)

        ' Every file component is listed in the single "Complete" feature. A file missing from
        ' AllFiles would be built but never installed.
        For Each [file] In InstallDir.AllFiles
            feature.AddElement(<ComponentRef Id=<%= [file].Id %>/>, ns)
        Next

        If Not Keys.IsEmpty Then
            feature.AddElement(<ComponentRef Id="RegistryEntries"/>, ns)
        End If

        feature.AddElement(<ComponentRef Id="StartMenuShortcuts"/>, ns)
        feature.AddElement(<ComponentRef Id="DesktopShortcuts"/>, ns)

        For Each shortcut In Shortcuts
            ' This emits one Icon per shortcut, with an Id that matches the Icon attribute written
            ' on that shortcut's Shortcut elements.
            product.AddElement(<Icon Id=<%= shortcut.Executable.Name %> SourceFile=<%= shortcut.Executable.Source %>/>, ns)
        Next

        Return New XDocument(wix)
    End Function

    ''' <summary>
    ''' Works recursively, so each level of subdirectories becomes a nested Directory element that
    ''' carries its own Id and Name.
    ''' </summary>
    Private Function DirectoryOf(wixDirectory As WixDirectory, ns As XNamespace) As XElement
        Dim rv As New XElement(ns + "Directory")

        rv.AddAttribute("Id", wixDirectory.Id)
        rv.AddAttribute("Name", wixDirectory.Name)

        For Each directory As WixDirectory In wixDirectory.Directories
            rv.AddElement(DirectoryOf(directory, ns))
        Next

        Return rv
    End Function

End Class
