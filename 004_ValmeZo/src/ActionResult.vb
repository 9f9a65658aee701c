Imports Sydadex.Sql

''' <summary>
''' Outcome of an action: data plus user-facing messages. ActionResultType defaults to Done and
''' Datetime to local time at construction, so errors need ActionResultType set explicitly.
''' </summary>
Public Class ActionResult
    Implements IActionResult
    ''' <summary>
    ''' The Sql query used to obtain the data.
    ''' </summary>

    Public Property SqlSentence As String

    ''' <summary>
    ''' Useful information to be displayed to the user, not considered an error but more like an explanation about the result.
    ''' </summary>

    Public Property InfoMessage As String Implements IActionResult.InfoMessage

    ''' <summary>
    ''' If true, the result is incomplete, and can be filled up with additional calls.
    ''' </summary>

    Public Property PartialResult As Boolean = False

    ''' <summary>
    ''' If there was an error, it will containt the error message.
    ''' </summary>

    Public Property Message As String Implements IActionResult.Message

    ''' <summary>
    ''' Holds the information parsed.
    ''' </summary>
    ''' <remarks>A <see cref="DataTable"/> or a <see cref="DBEntityDictionary"/>.</remarks>
    Public Property Data As Object

    ''' <summary>
    ''' The type of the data stored inside <see cref="Data"/>. Can be either <see cref="DBEntityDictionary"/> or <see cref="DataTable"/>.
    ''' </summary>
    Public Property ResultDataType As ActionResultDataType


    ''' <summary>
    ''' Determines if the result is an error a warning or a successful action.
    ''' </summary>
    Public Property ActionResultType As ActionResultType = ActionResultType.Done

    ''' <summary>
    ''' Time of the response obtained.
    ''' </summary>
    Public Property Datetime As DateTime = DateTime.Now Implements IActionResult.Datetime

    ''' <summary>
    ''' Nullable, so Nothing means not stated, which is distinct from False.
    ''' </summary>
    Public Property IsException As Boolean? Implements IActionResult.IsException
End Class
