' Mutable record of a user's identity, contact and token strings, feature toggles and current work
' state, with no logic of its own.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class UserData
    Public Property Username As String

    Public Property Name As String

    Public Property ShortName As String
    Public Property Mail As String
    Public Property Token As String

    Public Property TimesheetsEnabled As Boolean
    Public Property PomodoroEnabled As Boolean
    Public Property SoundEnabled As Boolean

    Public Property CurrentTask As String
    ''' <summary>
    ''' Decimal keeps these amounts exact, and both read zero until they are set.
    ''' </summary>
    Public Property WorkTime As Decimal
    Public Property BreakTime As Decimal
    Public Property CurrentDedication As String
    Public Property CurrentPomodoro As String
End Class
End Namespace
