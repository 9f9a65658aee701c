' Saves ISaveableAs documents from the WPF UI. SaveWpf saves in place, or falls back to SaveAsWpf
' when there is no location yet. SaveAsWpf uses either a local file dialog or a registered-server
' path. Per-type handlers stored in the module dictionary take precedence over the default server
' location dialog. PermisoParaCerrar asks the user before closing and reuses SaveWpf.
' SaveAndUpdateRecentFiles wraps SaveWpf and updates the recent files only when the save succeeds.
Imports ValmeZo
Imports DorsaVel.Paneles
Imports System.IO

Public Module ExtensionesDeSaveable
  ''' <summary>
  ''' Keyed by exact runtime type, because the lookup uses saveable.GetType. A handler registered
  ''' for a base type is therefore not used for derived types.
  ''' </summary>
  Private CustomsSaveAsInRegisteredServer As Dictionary(Of Type, Func(Of ISaveableAs, Boolean)) = New Dictionary(Of Type, Func(Of ISaveableAs, Boolean))

  ''' <summary> La función que se pasa como parámetro toma por parámetro el ISaveableAs y devuelve Boolean así:
  ''' TRUE: si deseaba guardar pero se produjo un error.
  ''' FALSE: Si el usuario canceló la acción. </summary>
  <System.Runtime.CompilerServices.Extension()>
  Public Sub RegisterCustomSaveAsInRegisteredServer(Of T As ISaveableAs)(saveAsFunction As Func(Of ISaveableAs, Boolean))
    ' Dictionary.Add throws on a duplicate key, so each type can be registered only once.
    CustomsSaveAsInRegisteredServer.Add(GetType(T), saveAsFunction)
  End Sub

  <System.Runtime.CompilerServices.Extension()>
  Public Function SaveAndUpdateRecentFiles(Of T As RecentFile)(saveable As ISaveableAs, props As UserProperties(Of T))
    Dim guardo As Boolean = saveable.SaveWpf

    If guardo = True AndAlso props IsNot Nothing Then
      ' Runs only after a successful save, using the location the save left in ActualLocation.
      props.RecentFiles.FindRecentFile(saveable.ActualLocation, True)
    End If

    Return guardo
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function SaveWpf(saveable As ISaveableAs) As Boolean
    ' Without a current location, saving always goes through the local Save As dialog, never the
    ' server.
    If saveable.ActualLocation Is Nothing Then
      Return saveable.SaveAsWpf(SaveAsMode.Local)
    Else
      If saveable.SaveLocation IsNot Nothing Then
        ' Refreshes the read-only state before checking it, so a file that became read-only after
        ' it was opened is still caught.
        saveable.SaveLocation.UpdateReadOnlyState()

        If saveable.SaveLocation.IsReadOnly Then
          Box(String.Format(Language.Literals.WeCannotSaveParameterBetweenQuotesBecauseTheFileIsReadOnlyInOrderToSaveChangesSaveReportWithNewNameInDifferentLocation, saveable.ActualLocation.FileName))

          Return False
        End If
      End If

      ' Errors block the save, and False is returned without calling Save.
      If saveable.ContainsErrorWhichPreventsSave = True Then
        UserInteraction.BoxWarning(Language.Literals.TheFileContainsErrorsAndNotPossibleToSave)

        Return False
      Else
        Return saveable.Save
      End If
    End If
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function SaveAsWpf(saveable As ISaveableAs, mode As SaveAsMode) As Boolean
    If mode = SaveAsMode.Local Then
      Return SaveAsLocaly(saveable)
    ElseIf mode = SaveAsMode.RegisteredServer Then
      Return SaveAsInRegisteredServer(saveable)
    Else
      Throw New NotImplementedException
    End If
  End Function

  Private Function SaveAsLocaly(saveable As ISaveableAs) As Boolean
    Dim opt As SaveFileDialogOptions = New SaveFileDialogOptions
    opt.DefaultFileName = saveable.DefaultFileName
    opt.Extensions = {saveable.FileExtension}
    Dim fi As FileInfo = SaveFileDialog.SelectFile(opt)

    ' A cancelled dialog gives Nothing, which is passed straight to SaveAs.
    Return saveable.SaveAs(fi?.ToFileLocation)
  End Function

  Private Function SaveAsInRegisteredServer(saveable As ISaveableAs) As Boolean
    If CustomsSaveAsInRegisteredServer.ContainsKey(saveable.GetType) = True Then
      ' The custom function's result is returned as is, with the meaning described in the summary
      ' above.
      Return CustomsSaveAsInRegisteredServer(saveable.GetType).Invoke(saveable)
    Else
      ' The dialog starts from the current location. A Nothing result is treated as a cancel and
      ' returns False.
      Dim loc As IFileLocation = PanelSelectServerLocation.SaveDialog(saveable.ActualLocation, saveable.DefaultFileName, saveable.FileExtension, True)

      If loc IsNot Nothing Then
        Return saveable.SaveAs(loc)
      Else
        Return False
      End If
    End If
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function PermisoParaCerrar(saveable As ISaveableAs) As Boolean
    ' With errors, the user can only choose between closing without saving and staying. That
    ' answer is returned directly.
    If saveable.ContainsErrorWhichPreventsSave = True Then
      Return Question(String.Format(Language.Literals.TheFileParameterBetweenQuotesContainsErrorsThatPreventSavingAskCloseWithoutSaving, saveable.DefaultFileName))
    ElseIf saveable.HasBeenModified = False Then
      Return True
    Else
      Dim res As QuestionResult = PreguntaCancelable(String.Format(Language.Literals.AskSaveChangesOfParameterBetweenQuotes, saveable.DefaultFileName))

      ' Cancel keeps the document open and No closes it without saving. Any other answer saves,
      ' and the document closes only if the save succeeded.
      If res = QuestionResult.Cancel Then
        Return False
      ElseIf res = QuestionResult.No Then
        Return True
      Else
        Return saveable.SaveWpf
      End If
    End If
  End Function

End Module
