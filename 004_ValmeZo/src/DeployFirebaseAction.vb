Imports Sydadex
Imports Sydadex.Sql
''' <summary>
''' Implementación de deploy para Firebase
''' </summary>
Public Class DeployFirebaseAction : Inherits DeployAction
    Private ReadOnly Directory As System.IO.DirectoryInfo
    Sub New(dir As System.IO.DirectoryInfo)
        Me.Directory = dir
    End Sub
    Protected Overrides Sub InvokeDeploy(engine As EngineContext)

        ' FirebaseDirectory is recomputed on every access from the directory given to the
        ' constructor.
        If Me.FirebaseDirectory Is Nothing Then Throw New System.IO.FileNotFoundException("No se ha encontrado firebase.json")

        ' The Firebase CLI reads firebase.json from the working directory, so that directory is
        ' made current first.
        Me.FirebaseDirectory.SetAsCurrent
        Dim TempFile = TempDirectory.GetTempTxtFile
        ' Output goes to a temporary file, and the path is double-quoted so that spaces survive.
        Dim Comando = ("deploy > " & TempFile.FullName.EntrecomillaDoble).NoTranslate
        Dim Pro = Files.Firebase.Start(Comando, Nothing)
        ' Blocks with no timeout until the CLI exits: Start returns its output once it has ended.
        ' Success is judged only by "Deploy complete!" appearing in the output, not by the exit
        ' code. The temporary file path is reported so the output can be inspected.
        If Not (Pro & TempFile.ReadAllText).Contains("Deploy complete!") Then Throw New SydadexException($"Deploy incompleto ({TempFile.FullName})".NoTranslate)

    End Sub

    Public ReadOnly Property FirebaseDirectory As System.IO.DirectoryInfo
        Get
            Return Me.Directory.FindOut("firebase.json")?.Directory


        End Get
    End Property

    Public Overrides Function ShortDescription() As String
        Return $"Deploy Firebase: {Me.FirebaseDirectory?.FullName}".NoTranslate
    End Function


End Class
