' Underline styles, plain ones first and then Thick forms of all but Double, built under any of
' five CRONO constants.
#If CRONOSQL OrElse CRONOWEB OrElse CRONONET OrElse CRONOCLI OrElse CRONOXML Then
''' <summary>
''' Underline types
''' </summary>
Public Enum UnderlineTypes
    None
    [Single]
    [Double]
    LongDashed
    Dotted
    Dashed
    DashDotted
    DashDotDotted

    ThickSingle
    ThickDotted
    ThickDashed
    ThickDashDotted
    ThickDashDotDotted
    ThickLongDashed
End Enum
#End If
