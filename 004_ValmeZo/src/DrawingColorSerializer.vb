Imports Sydadex.Sql

'Objetivo de la clase:
' Un objeto System.Drawing.Color = Integer Alfa, Integer-R, G y B
'En un proyecto se hace necesario cambiar el formato
' de serialización de SMTP y RTF a las opciones genéricas y disponibles por SDL.
'Si encuentra las etiquetas <SMTP> u otras que no encajen con el formato generico
' y dichas etiquetas deban asignarse a propiedades System.Drawing.Color, tendremos
' una instancia de esta clase como Serializer muy útil.

<SDL("DRAWING COLOR", SerializationModes.Text)>
Friend Class DrawingColorSerializer
    Inherits Serializer(Of System.Drawing.Color)

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The expression is evaluated to a String and then parsed as hex text.
    ''' </summary>
    Sub New(expr As IExpression)
        Me.New(expr.Evaluate(Of String))
    End Sub

    Sub New(item As System.Drawing.Color)
        MyBase.New(item)
    End Sub

    Sub New(bytes As Byte())
        ' The packed Integer goes to Color.FromArgb, which reads the top byte as alpha and the
        ' rest as red, green and blue.
        Me.New(bytes.ToInteger)
    End Sub

    Sub New(hex As String)
        Me.New(hex.ToByteArray)
    End Sub

    Sub New(argb As Integer)
        MyBase.New(System.Drawing.Color.FromArgb(argb))
    End Sub

    ''' <summary>
    ''' Name shadows the base member and holds hex text. The setter parses through the same
    ''' bytes-to-Integer path as the hex constructor.
    ''' </summary>
    Public Overloads Property Name As String
        Get
            Return Item.ToHex()
        End Get
        Set(value As String)
            Item = System.Drawing.Color.FromArgb(value.ToByteArray().ToInteger)
        End Set
    End Property

End Class
