''' <summary>
''' Asociacion de un tipo a numeradores de iconos de 16x16, 24x24 y 32x32
''' </summary>
Public Class ImageAttribute
    Inherits Attribute

    ''' <summary>
    ''' Each size stays Nothing unless a constructor sets it. No constructor sets both 24 and
    ''' 32, or all three.
    ''' </summary>
    Public ReadOnly Property Image16 As Images16?

    Public ReadOnly Property Image24 As Images24?

    Public ReadOnly Property Image32 As Images32?


    Sub New(img As Images16)
        Me._Image16 = img
    End Sub

    Sub New(img As Images24)
        Me._Image24 = img
    End Sub

    Sub New(img As Images32)
        Me._Image32 = img
    End Sub

    Sub New(img16 As Images16, img24 As Images24)
        Me._Image16 = img16
        Me._Image24 = img24
    End Sub

    Sub New(img16 As Images16, img32 As Images32)
        Me._Image16 = img16
        Me._Image32 = img32
    End Sub

End Class
