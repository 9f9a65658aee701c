''' <summary>
''' HTML element names; the members mix Pascal and lower case, as in Div and ul.
''' </summary>
Public Enum HtmlElementNames
    Html
    Body
    Head
    Div
    Style
    Script
    Table
    Span
    ul
    li
    h1
    h2
    h3
    h4
    h5
    h6
End Enum
