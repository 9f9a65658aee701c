' Tracks the project currently open in this application and reacts when it changes. Assigning
' Nothing to Proyecto calls SydadexApplication.CloseCurrentApplicationIfOtherOpened, clears the
' user project and clears the current location. Assigning a real project records its location and
' its folder in the recent files, unless the domain is in testing mode. AbrirProyecto does nothing
' more when TryActivateExistingInstance succeeds for the project file. Otherwise it loads the
' project into this instance if none is open yet, or starts a new process of the same executable
' for it. VerifyProject only shows warnings and never stops the load.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel

Public Class App
    Inherits Clonado

    Private CreateStaticWebReportAction As CreateStaticWebAction
    Public Property ProcessName As String
    Public Property ProcessProgress As Double

    ''' <summary>
    ''' Shadows hides the base class's member of the same name, so this class's property and the
    ''' base class work with different storage.
    ''' </summary>
    Private Shadows _Proyecto As Proyecto
    Public Overloads Property Proyecto As Proyecto
        Get
            Return Me._Proyecto
        End Get
        Set(ByVal value As Proyecto)
            Me._Proyecto = value
            If value Is Nothing Then
                SydadexApplication.CloseCurrentApplicationIfOtherOpened()
                Me._UserProject = Nothing
                Instances.Current.Location = Nothing
            ElseIf CurrentDomain.IsTesting Then
                '' Do Nothing
            Else
                Instances.Current.Location = value?.ActualLocation
                Application.UserProperties.RecentFiles.FindRecentFile(value.Carpeta.ToDirectoryLocation, True)
            End If
            ' Runs after every branch, including clearing and testing mode, so anything bound to
            ' the clone refreshes whether a project was set or removed.
            CType(Me, IClonado).Clon.NotifySomePropertiesMightHaveChanged()
        End Set
    End Property

    Private _UserProject As EtlRecentProject
    Public ReadOnly Property UserProject As EtlRecentProject
        Get
            Return _UserProject
        End Get
    End Property

    Public Sub AbrirProyecto(ByVal projectDirectory As IO.DirectoryInfo)
        Dim projectFile As IO.FileInfo = projectDirectory.EtlProjectFile()
        If Not SydadexApplication.TryActivateExistingInstance(projectFile.ToFileLocation) Then
            If Me.Proyecto Is Nothing Then
                Try
                    SydadexApplication.ExecuteLongAction(Sub()
                                                           ' Proyecto must be assigned before VerifyProject
                                                           ' runs, because VerifyProject returns at once while
                                                           ' Proyecto is Nothing.
                                                           Me.Proyecto = Proyecto.Read(projectDirectory)
                                                           VerifyProject()
                                                       End Sub, Nothing)
                Catch ex As Exception
                    ' Any failure while reading or verifying is rethrown as a SydadexException
                    ' whose message includes the original message, and the original exception is
                    ' kept as the inner one.
                    Throw New SydadexException(String.Format(Literals.ItWasNotPossibleToOpenTheProjectColonParameter, ex.Message), ex, False)
                End Try
            Else
                ' The file path is wrapped in double quotes, so a path with spaces reaches the new
                ' process as one argument.
                Process.Start(Me.Assembly.ExecutableFile()?.FullName, $"/q {projectFile.FullName.EntrecomillaDoble}")
            End If
        End If
    End Sub

    Public Sub VerifyProject()
        If Me.Proyecto Is Nothing Then Return
        ' An empty strategies file name and a configured file that is missing each get their own
        ' message.
        If Me.Proyecto.StrategiesFileName.IsNullOrEmpty Then
            UserInteraction.Box(Literals.NoStrategiesFilesHaveBeenConfiguredInThisProject)
        Else
            If Not Me.Proyecto.StrategiesFile.ExistsNow Then UserInteraction.Box(Literals.TheStrategiesFileDoesNotExist)
        End If
    End Sub

End Class
