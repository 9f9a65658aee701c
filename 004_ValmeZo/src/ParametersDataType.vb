Imports ValmeZo.Language
Imports Sydadex.Sql

#If Sql Then

Public Enum ParametersDataType
    <DescriptionAttribute(GetType(Literals), "Numerical")>
    Numeric
    <DescriptionAttribute(GetType(Literals), "_String")>
    [String]
    <DescriptionAttribute(GetType(Literals), "_Date")>
    [Date]
    <DescriptionAttribute(GetType(Literals), "_Boolean")>
    [Boolean]
    ''' <summary>
    ''' Expression is described by the Formula key. String, Date and Boolean use underscored
    ''' keys.
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Formula")>
    Expression
    <DescriptionAttribute(GetType(Literals), "BusinessItem")>
    BusinessItem
    ''' <summary>
    ''' A picture: no value a user types, so the parameter windows leave it out.
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "Image")>
    Picture
End Enum
#End If
