' Supplies the built-in ETL assets: a default project zip, text templates read from embedded
' resources, and a preset of ETL options with standard date column names. ExtractDefaultProjectTo
' unzips into the given directory the same zip file that DefaultEtlProjectZip returns.
Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql


Public MustInherit Class EtlResources
    Implements Sql.IStatic

    Private Shared ReadOnly Assembly As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly


    Public Shared ReadOnly Property DefaultEtlProjectZip As FileInfo
        Get
            ' GetOnce is given the factory and this property's name as key. The factory writes the
            ' embedded zip bytes to a new temporary .zip file and returns that file.
            Return InstanceMemorizer(Of EtlResources).GetOnce(
                Function()
                    Dim file = TempDirectory.GetTempFile(FileExtensions.Zip)
                    file.WriteAllBytes(My.Resources.Default_ETL_Project)
                    Return file
                End Function,
                NameOf(DefaultEtlProjectZip)
            )
        End Get
    End Property

    Public Shared Sub ExtractDefaultProjectTo(dir As DirectoryInfo)
        DefaultEtlProjectZip.UnzipToDirectory(dir)
    End Sub

    Public Shared ReadOnly Property SampleJob As String
        Get
            ' Each read loads the resource text again; unlike the project zip, nothing is cached
            ' here.
            Return Assembly.GetStringResource("SampleJob.job")
        End Get
    End Property

    Public Shared ReadOnly Property DefaultInit As String
        Get
            Return Assembly.GetStringResource("DefaultInit.sql")
        End Get
    End Property

    Public Shared ReadOnly Property DefaultLoad As String
        Get
            Return Assembly.GetStringResource("DefaultLoad.sql")
        End Get
    End Property

    Public Shared ReadOnly Property DefaultEtlOptions As Sql.EtlOptions
        Get
            ' A new EtlOptions object is built on every read, so a caller that changes it does not
            ' alter what the next caller gets.
            Return New Sql.EtlOptions With {
                .InsertedDateColumnName = "InsertDate",
                .UpdatedDateColumnName = "UpdateDate",
                .DeletedDateColumnName = "DeleteDate",
                .StartDateColumnName = "StartDate",
                .EndDateColumnName = "EndDate",
                .DefaultEndDate = New Date(2100, 1, 1),
                .CurrentDateExpression = "getdate()".ToExpression()
            }
        End Get
    End Property
End Class
