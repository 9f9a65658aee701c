Imports System.Runtime.CompilerServices
Imports Sydadex.Sql


Public Module ExtensionesDeEnum

  ''' <summary> 
  ''' Devuelve un atributo asociado al valor de un campo de una enumeración 
  ''' pero guarda el resultado para no tener que obtenerlo de nuevo. 
  ''' La idea fundamental detrás de esto sería que podamos obtener etiquetas 
  ''' legibles de los elementos de una enumeración, evitando acudir a tablas.<br></br>
  ''' Para ello podemos añadir un atributo llamado LegibleAttribute en una enumeración como esta:
  ''' <code>
  '''Namespace Sydadex.Sql
  '''Public Enum CampoTabla
  '''  <Legible("Código")> ID
  '''  <Legible("Nombre o descripción")> nombre
  '''  <Legible("Sección")> region
  '''End Enum
  ''' End Namespace
  ''' </code>
  ''' Y después obtener estas etiquetas así
  ''' <code>
  '''Dim t As New Tabla("ocupantes")
  '''Dim campos = t.Columnas.Where(Function(c) c.CampoTabla = 0 OrElse c.ExisteEnBaseDatos)
  '''Dim i As Integer
  '''For Each c in campos 
  '''  i += 1
  '''  Console.WriteLine($"Campo {i}: {c.CampoTabla.GetEnumAttributeOnce(Of LegibleAttribute)()?.LegibleN}")
  '''Next
  ''' </code>
  ''' </summary> 
  <Extension()>
  Public Function GetEnumAttributeOnce(Of T As Attribute)(obj As [Enum]) As T
    ' The cache key is the method name, the same string for every T; the lambda runs only when
    ' GetOnce needs to compute the value.
    Return obj.GetOnce(Function() obj.GetEnumAttribute(Of T)(), NameOf(GetEnumAttributeOnce))
  End Function

  ''' <summary>
  ''' The first attribute of type T on the member of the enumeration, or Nothing.
  ''' </summary>
  <Extension()>
  Public Function GetEnumAttribute(Of T As Attribute)(obj As [Enum]) As T
    Dim field = obj?.GetType().GetField(obj.ToString())
    Return If(field Is Nothing, Nothing, field.GetCustomAttributes(GetType(T), False).OfType(Of T).FirstOrDefault())
  End Function

  ''' <summary>
  ''' The text of the member's description attribute, or the member's name when it has none.
  ''' </summary>
  <Extension()>
  Public Function DescriptionAttribute(obj As [Enum]) As String
    If obj Is Nothing Then Return Nothing
    Return If(obj.GetEnumAttribute(Of System.ComponentModel.DescriptionAttribute)()?.Description, obj.ToString())
  End Function

  ''' <summary>
  ''' The code of the member's description (the ISO code of a language), or Nothing.
  ''' </summary>
  <Extension()>
  Public Function CodeAttribute(obj As [Enum]) As String
    Return obj?.GetEnumAttribute(Of Sydadex.Sql.DescriptionAttribute)()?.Code
  End Function

  ''' <summary>Devuelve un SELECT * a la vista</summary>
  ''' <param name="viewName">Nombre de la vista</param>
  <Extension()>
  Public Function SelectAllSql(viewName As SydadexViewName) As String
    Return viewName.ViewName.ToIdentifier().SelectAllSql()
  End Function

  ''' <summary>
  ''' Obtiene la posición a partir de un tipo de alineación que incluya doble alineación
  ''' </summary>
  ''' <param name="align">Tipo de alineación</param>
  ''' <returns>Posición</returns>
  <Extension()>
  Public Function Position(align As ItemFullPosition) As ItemPosition
    Select Case align
      ' The first word of the name picks the side, so TopLeft gives Top but LeftTop gives Left.
      Case ItemFullPosition.Top, ItemFullPosition.TopLeft, ItemFullPosition.TopRight : Return ItemPosition.Top
      Case ItemFullPosition.Bottom, ItemFullPosition.BottomLeft, ItemFullPosition.BottomRight : Return ItemPosition.Bottom
      Case ItemFullPosition.Left, ItemFullPosition.LeftTop, ItemFullPosition.LeftBottom : Return ItemPosition.Left
      ' Right, RightTop, RightBottom and any value not listed above all fall here and return
      ' Right.
      Case Else : Return ItemPosition.Right
    End Select
  End Function

  ''' <summary>¿Es posición vertical (arriba/abajo)?</summary>
  ''' <param name="position">Posición</param>
  <Extension()>
  Public Function IsVerticalPosition(position As ItemPosition) As Boolean
    ' Center is not vertical; only Top and Bottom are.
    Return position.IsIn(ItemPosition.Top, ItemPosition.Bottom)
  End Function

  ''' <summary>
  ''' Obtiene la alineación a partir de un tipo de alineación que incluya doble alineación
  ''' </summary>
  ''' <param name="align">Tipo de alineación</param>
  ''' <returns>Alineación</returns>
  <Extension()>
  Public Function Alignment(align As ItemFullPosition) As ItemPositionAlignment
    Select Case align
      ' The second word picks the alignment: Left or Top gives Start, Right or Bottom gives End,
      ' whatever the side.
      Case ItemFullPosition.TopLeft, ItemFullPosition.LeftTop, ItemFullPosition.BottomLeft, ItemFullPosition.RightTop : Return ItemPositionAlignment.Start
      Case ItemFullPosition.TopRight, ItemFullPosition.LeftBottom, ItemFullPosition.BottomRight, ItemFullPosition.RightBottom : Return ItemPositionAlignment.End
      ' Plain sides with no second word, and any unlisted value, give Center.
      Case Else : Return ItemPositionAlignment.Center
    End Select
  End Function

  ''' <summary>Obtiene la posición vertical</summary>
  ''' <returns>Posición vertical o Center si es horizontal</returns>
  <Extension()>
  Public Function VerticalPosition(align As ItemFullPosition) As ItemPosition
    Select Case align
      ' Both word orders count here, so LeftTop and RightTop are Top too; plain Left and Right
      ' give Center.
      Case ItemFullPosition.Top, ItemFullPosition.TopLeft, ItemFullPosition.TopRight, ItemFullPosition.LeftTop, ItemFullPosition.RightTop
        Return ItemPosition.Top
      Case ItemFullPosition.Bottom, ItemFullPosition.BottomLeft, ItemFullPosition.BottomRight, ItemFullPosition.LeftBottom, ItemFullPosition.RightBottom
        Return ItemPosition.Bottom
      Case Else
        Return ItemPosition.Center
    End Select
  End Function
  ''' <summary>Obtiene la posición horizontal</summary>
  ''' <returns>Posición horizontal o Center si es vertical</returns>
  <Extension()>
  Public Function HorizontalPosition(align As ItemFullPosition) As ItemPosition
    Select Case align
      ' Both word orders count here, so TopRight is Right; plain Top and Bottom give Center.
      Case ItemFullPosition.Right, ItemFullPosition.TopRight, ItemFullPosition.BottomRight, ItemFullPosition.RightTop, ItemFullPosition.RightBottom
        Return ItemPosition.Right
      Case ItemFullPosition.Left, ItemFullPosition.TopLeft, ItemFullPosition.BottomLeft, ItemFullPosition.LeftTop, ItemFullPosition.LeftBottom
        Return ItemPosition.Left
      Case Else
        Return ItemPosition.Center
    End Select
  End Function

End Module
