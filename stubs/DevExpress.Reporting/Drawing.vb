' Stand-in for DevExpress.Drawing (DevExpress Drawing): the paper kind and the margins of a report's pages.

Namespace DevExpress.Drawing.Printing

  ''' <summary>Standard paper sizes (same numbers as System.Drawing.Printing.PaperKind).</summary>
  Public Enum DXPaperKind
    Custom = 0
    Letter = 1
    Tabloid = 3
    Ledger = 4
    Legal = 5
    Statement = 6
    Executive = 7
    A3 = 8
    A4 = 9
    A5 = 11
    B4 = 12
    B5 = 13
    A6 = 70
  End Enum

End Namespace

Namespace DevExpress.Drawing

  ''' <summary>Page margins, in the report's units.</summary>
  Public Class DXMargins
    Public Sub New()
    End Sub
    Public Sub New(left As Single, right As Single, top As Single, bottom As Single)
      Me.Left = left
      Me.Right = right
      Me.Top = top
      Me.Bottom = bottom
    End Sub
    Public Property Left As Single
    Public Property Right As Single
    Public Property Top As Single
    Public Property Bottom As Single
  End Class

End Namespace
