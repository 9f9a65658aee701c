Partial Friend Class ComandoClon
    ''' <summary>The clone whose Original holds the command property.</summary>
    Friend ReadOnly Clon As Clon
End Class
