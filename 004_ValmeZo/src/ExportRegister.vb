Imports System.Runtime.CompilerServices
Imports Crono.Sql


Public MustInherit Class ExportRegister
    Implements IStatic

    Public Const MinNumberOfRecordsToRegister As Integer = 100
    Public Const NumberOfMonthsToKeepHistory As Integer = 12

    Protected Sub New()
    End Sub


    ''' <summary>
    ''' Copies go under CopiesDirectory\&lt;user&gt;\&lt;year and month of today&gt;.
    ''' </summary>
    Friend Shared ReadOnly Property CurrentCopiesDirectory As IO.DirectoryInfo
        Get
            Return CronoDirectories.CopiesDirectory.CombineDirectory(Environment.UserName.ToValidFilename).CombineExistingDirectory(Date.Today.ToYYYYMM)
        End Get
    End Property


    ''' <summary>
    ''' The copy runs in the background, while old-month pruning runs on the caller's thread right
    ''' after starting it.
    ''' </summary>
    Private Shared Sub RegisterCopyExport(action As Action)

        'Exporta en background, pero llama al proceso de borrar el histórico
        Try 'En background, cualquier excepción no se tranmitiría y por lo tanto aparecería un crash violento
            RunInBackground(action.SurroundWithTry)

            ' The cutoff is the first day of the month twelve months back. Folders whose name
            ' parses to a date on or before it are deleted, and folders whose name does not parse
            ' are left alone.
            Dim minDate = Date.Today.FirstDayOfTheMonth.AddMonths(-NumberOfMonthsToKeepHistory)
            ' The parent is the user folder, so only this user's month folders are pruned.
            Dim dirs = CurrentCopiesDirectory.Parent.GetDirectories.ToList
            For Each d In dirs
                Dim dirDate = d.Name.TryToDate
                If dirDate IsNot Nothing Then
                    If dirDate <= minDate Then
                        d.Delete(True)
                    End If
                End If
            Next

        Catch ex As Exception
            ex.ExcepcionSilenciosa
        End Try

    End Sub

    Public Shared Sub RegisterCopy(data As String, name As String)
        RegisterCopyExport(
            Sub()
                ' Data with fewer than MinNumberOfRecordsToRegister lines, 100, is not archived.
                If data.NotIsNullOrEmpty AndAlso data.LinesCount >= MinNumberOfRecordsToRegister Then
                    OutputFile($"{name}.txt").WriteText(data)
                End If
            End Sub
        )
    End Sub

    Public Shared Sub RegisterExport(file As IO.FileInfo)
        RegisterCopyExport(
            Sub()
                If file Is Nothing Then
                    Return
                End If
                ' A file that no longer exists is skipped, and an existing copy with the same name
                ' is overwritten.
                If file.ExistsNow Then
                    Dim dest = OutputFile(file.Name)
                    file.CopyTo(dest.FullName, True)
                End If
            End Sub
        )
    End Sub

    Private Shared Function OutputFile(nameWithExtension As String) As IO.FileInfo
        'Si vamos muy rápido se podrían salrir de fase de grabación, así que controlamos que no exista y que haya pasado al menos 1ms
        Dim result As IO.FileInfo
        ' The timestamp prefix keeps repeated exports of the same name apart.
        result = CurrentCopiesDirectory.Combine($"{Date.Now.IsoDateForFilename} {nameWithExtension}")
        If result.Exists Then
            Call (1).Sleep()
            result = CurrentCopiesDirectory.Combine($"{Date.Now.IsoDateForFilename} {nameWithExtension}")
        End If
        Return result
    End Function

End Class
