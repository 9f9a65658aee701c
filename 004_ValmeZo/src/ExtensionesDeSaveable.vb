' Saves objects either through their own custom save or by writing FileContent to SaveLocation,
' with before and after hooks. TrySave reports the outcome as an ExecutionResult; Save turns
' anything but Correct into an exception, and SaveAs sets the location before delegating to Save.
' ActualLocation picks the location to read back for change detection.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeSaveable

    <Extension()> Public Function Save(saveable As ISaveable) As Boolean
        Dim info = SessionInformation.Add("Save")
        Dim result = saveable.TrySave
        info.EndTime = DateTime.Now
        If result.ResultType = ExecutionResultType.Correct Then
            Return True
        Else
            ' A Warning result, such as a missing save location, also throws here, so Save returns
            ' True or throws.
            Throw New SydadexException(result.Message, result.Exception, False)
        End If
    End Function

    <Extension()> Public Function TrySave(saveable As ISaveable) As ExecutionResult
        ' OnBeforeSave runs only when saving is possible, and OnAfterSave only after a write that
        ' did not throw.
        If saveable.CanSave Then
            saveable.OnBeforeSave()
            Try
                If TypeOf saveable Is ICustomSaveable Then
                    saveable.Cast(Of ICustomSaveable).CustomSave()
                Else
                    saveable.SaveLocation.WriteText(saveable.FileContent)
                End If
                saveable.OnAfterSave()
                Return New ExecutionResult(String.Empty, ExecutionResultType.Correct)
            Catch ex As Exception
                ' Any write or hook failure is caught and returned with the file name and the
                ' exception.
                Return New ExecutionResult(String.Format(Language.Literals.CouldNotSaveFileParameterColonParameter, saveable.ActualLocation?.FileName, ex.Message), ex)
            End Try
        Else
            Return New ExecutionResult(Language.Literals.FileToSaveNotSpecified, ExecutionResultType.Warning)
        End If
    End Function

    <Extension()> Public Function SaveAs(saveable As ISaveableAs, location As IFileLocation) As Boolean
        If location Is Nothing Then Return False
        ' The location is assigned first so CanSave sees it; it stays assigned even if saving
        ' fails.
        saveable.SaveLocation = location
        If saveable.CanSave Then
            saveable.OnBeforeSaveAs()
            ' A failed save surfaces as the exception from Save, not as a False result here.
            If saveable.Save Then
                location.UpdateAndSaveRegisteredServer
                Return True
            End If
        End If
        Return False
    End Function

    <Extension()> Public Function HasBeenModified(saveable As ISaveable) As Boolean
        ' No location counts as modified; a location whose file does not exist counts as not
        ' modified.
        Return saveable.ActualLocation Is Nothing OrElse
            (saveable.ActualLocation.Exists AndAlso Not saveable.ActualLocation.ReadAllText.Equals(saveable.FileContent))
    End Function

    <Extension()>
    Public Function ContainsErrorWhichPreventsSave(saveable As ISaveable) As Boolean
        Try
            ' Content that is Nothing or throws while being built is treated as blocking the save.
            Return saveable.FileContent Is Nothing
        Catch ex As Exception
            Return True
        End Try
    End Function

    <Extension()> Private Function CanSave(saveable As ISaveable) As Boolean
        ' Custom saveables decide for themselves; others only need a SaveLocation.
        If TypeOf saveable Is ICustomSaveable Then
            Return saveable.Cast(Of ICustomSaveable).CanSave
        End If
        Return saveable.SaveLocation IsNot Nothing
    End Function

    <Extension()> Public Function ActualLocation(saveable As ISaveable) As IReadableFileLocation
        If TypeOf saveable Is ISaveableWithoutSaveLocation Then
            Return saveable.Cast(Of ISaveableWithoutSaveLocation).ReadLocation
        Else
            Return saveable.SaveLocation
        End If
    End Function

End Module
