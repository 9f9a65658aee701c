' Stand-in for Alternet.Common (AlterNET): text ranges.
Namespace Alternet.Common
  ''' <summary>A range of text from a start point to an end point (X column, Y line).</summary>
  Public Class Range
    Public Sub New(startPoint As System.Drawing.Point, endPoint As System.Drawing.Point)
      Me.StartPoint = startPoint
      Me.EndPoint = endPoint
    End Sub
    Public ReadOnly Property StartPoint As System.Drawing.Point
    Public ReadOnly Property EndPoint As System.Drawing.Point
  End Class
  Public Interface IRangeList
    Inherits IList(Of Range)
  End Interface
  Public Class RangeList
    Inherits List(Of Range)
    Implements IRangeList
  End Class
End Namespace
