Imports ValmeZo.Language
Imports Sydadex.Sql

#If DATA Then

''' <summary>
''' Order modes
''' </summary>
Public Enum OrderMode

    ''' <summary>
    ''' None (Ascending)
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "None")>
    None

    ''' <summary>
    ''' Ascending
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Ascending")>
    Asc

    ''' <summary>
    ''' Descending
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Descending")>
    Desc

End Enum
#End If
