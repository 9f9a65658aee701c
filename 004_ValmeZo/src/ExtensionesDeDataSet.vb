Imports System.IO
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeDataSet

    ''' <summary>
    ''' Writes the tables as DataSet XML with its schema, so DataSet.ReadXml (BULK DATASET) reads
    ''' them back with their column types. The folder is created when missing and an existing file
    ''' is replaced.
    ''' </summary>
    <Extension>
    Public Sub SaveDataset(file As FileInfo, data As DataSet)
        If file.Directory IsNot Nothing AndAlso Not file.Directory.Exists Then file.Directory.Create()
        ' WriteXml refuses tables without a name.
        For i = 0 To data.Tables.Count - 1
            If String.IsNullOrEmpty(data.Tables(i).TableName) Then data.Tables(i).TableName = $"Table{i + 1}"
        Next
        data.WriteXml(file.FullName, XmlWriteMode.WriteSchema)
        file.Refresh()
    End Sub

    ''' <summary>
    ''' Reads a file written by SaveDataset (DataSet XML, with or without its schema).
    ''' </summary>
    <Extension>
    Public Function ReadDataset(file As FileInfo) As DataSet
        Using stream = file.OpenRead()
            Return stream.ReadDataset()
        End Using
    End Function

End Module
