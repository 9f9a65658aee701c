' Classifies files by extension against the FileExtensions groups, and creates a missing file from
' a template.
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql


Public Module ExtensionesDeFileInfo
    Public Function EsSql(file As IO.FileInfo) As Boolean
        Return Es(file, FileExtensions.Sql)
    End Function
    Public Function EsJob(file As IO.FileInfo) As Boolean
        Return Es(file, FileExtensions.Job)
    End Function

    Public Function Es(file As IO.FileInfo, fileExtensions As FileExtensions) As Boolean
        If file Is Nothing Then Return False
        ' A Nothing file never matches. FileInfo.Extension keeps its leading dot, so each listed
        ' extension is compared against that form.
        Return fileExtensions.Extensions.Any(Function(ext) ext.EsEquivalente(file.Extension))
    End Function
    Public Function EsEtlFile(file As IO.FileInfo) As Boolean
        Return Es(file, FileExtensions.EtlFiles)
    End Function
    Public Sub CreateIfNotExists(fi As IO.FileInfo, template As IO.FileInfo)
        ' @@TABLENAME in the template becomes the target's name without extension, so a target
        ' Clientes.sql gets Clientes.
        ValmeZo.ExtensionesDeFileInfo.CreateIfNotExists(fi, template.ReadAllText, New Sql.Replacement() {New Sql.Replacement("@@TABLENAME", fi.NameWithoutExtension)})
    End Sub


End Module
