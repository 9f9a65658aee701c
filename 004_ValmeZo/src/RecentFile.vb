Imports Sydadex.Sql

''' <summary>
''' Date and Pinned raise events that the owning RecentFileCollection uses to keep its ordering.
''' </summary>
Public MustInherit Class RecentFile
  Implements IRecentFile


  Protected Sub New()
  End Sub

  ''' <summary>
  ''' Both events fire on every set, even when the value is unchanged.
  ''' </summary>
  Public Event AncladoCambiado(ar As RecentFile)
  Public Event FechaCambiada(ar As RecentFile)

  ''' <summary>
  ''' Identifica la colección a la que pertenece el elemento
  ''' </summary>
  ''' <remarks></remarks>
  Public ParentCollection As IList

  ''' <summary>
  ''' Representación del nombre que se va a mostrar
  ''' </summary>
  Public Overridable ReadOnly Property DisplayPath() As String
    Get
      Return Me.Location?.Localizator
    End Get
  End Property

  Public Property Location As ILocation Implements IRecentFile.Location

  Public ReadOnly Property IsRemote() As Boolean
    Get
      ' Requires Location to be set, unlike DisplayPath and Nombre.
      Return Not Me.Location.IsLocal
    End Get
  End Property

  Public Property [Date] As Date Implements IRecentFile.Date
    Get
      Return _Fecha
    End Get
    Set(value As Date)
      _Fecha = value
      RaiseEvent FechaCambiada(Me)
    End Set
  End Property

  Public Property Pinned As Boolean Implements IRecentFile.Pinned
    Get
      Return _Anclado
    End Get
    Set(value As Boolean)
      _Anclado = value
      RaiseEvent AncladoCambiado(Me)
    End Set
  End Property

  Public Overridable ReadOnly Property Nombre() As String
    Get
      Dim l = Me.Location
      If l Is Nothing Then Return Nothing
      Return l.Name()
    End Get
  End Property

  ''' <summary>
  ''' Todas las condiciones que deben darse para que un fichero reciente pueda darse por válido.
  ''' </summary>
  ''' <returns>Un texto informativo que explica la razón de que no deba recuperarse el fichero, o Nothing
  ''' si no hay ninguna razón derivada de las condiciones que definen la validez del fichero</returns>
  ''' <remarks></remarks>
  Protected Overridable Function RazonesBorrar() As String
    ' Override to add further conditions. Any non-empty text marks the entry for removal.
    If Not Me.Location.Exists Then Return String.Format(Language.Literals.FileNotFoundParameter, Me.Location.Localizator)
    Return Nothing
  End Function


  ''' <summary>
  ''' Las condiciones para recuperar un fichero reciente (p. ej. que exista)
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function PuedeObtenerReciente() As Boolean
    ' Holding Control turns opening the entry into removing it.
    Dim borrarReciente = Device.IsControlKeyDown
    Dim hayCondicionBorrar = False
    Dim motivoBorrado = Language.Literals.FileRemovedFromRecentList
    If borrarReciente Then
      hayCondicionBorrar = True
    Else
      Dim razonBorrar = Me.RazonesBorrar()
      If Not String.IsNullOrEmpty(razonBorrar) Then
        hayCondicionBorrar = True
        ' The reason comes first, then the removed-from-list notice, separated by a new line.
        motivoBorrado = $"{razonBorrar}{vbNewLine}{motivoBorrado}"
      End If
    End If
    If hayCondicionBorrar Then
      'Se elimina de la lista de recientes
      Me.Remove
      If borrarReciente Then
        'Se lanza esta excepción para que se recupere como una forma de eliminar accesos directos del listado de recientes desde
        'los diálogos de abrir y guardar, que no disponen de un listado de recientes
        Throw New DeleteRecentPetitionException(motivoBorrado)
      Else
        Throw New Exception(motivoBorrado)
      End If
    End If
    ' Only True is ever returned; a failing condition throws instead.
    Return True
  End Function

  Public Sub Remove()
    ' Does nothing when the entry has no collection or was already removed.
    If Me.ParentCollection IsNot Nothing AndAlso Me.ParentCollection.Contains(Me) Then Me.ParentCollection.Remove(Me)
  End Sub

  Protected MustOverride Function ObjetoReciente() As Object

  ''' <summary>
  ''' Obtiene el objeto al que apunta la ruta del fichero si este existe
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>
  ''' Provoca excepción DeleteRecentPetitionException si el usuario tiene la tecla Control
  ''' pulsada. Este tipo de excepción se debe escuchar para borrar los accesos directos
  ''' asociados a archivos que ya no existen en listados de 'Abrir' y 'Salvar'
  ''' </remarks>
  Public Function ObtenerObjetoReciente() As Object
    If Me.PuedeObtenerReciente Then Return Me.ObjetoReciente
    Return Nothing
  End Function

  Protected Overridable Async Function ObjetoRecienteAsync(token As Threading.CancellationToken) As Task(Of Object)
    ' Runs ObjetoReciente on the thread pool. The token only prevents a start that has not
    ' happened yet.
    Return Await Threading.Tasks.Task.Run(Of Object)(AddressOf Me.ObjetoReciente, token)
  End Function

  Public Async Function ObtenerObjetoRecienteAsync(token As Threading.CancellationToken) As Task(Of Object)
    ' The checks, including the Control key, run synchronously on the calling thread before the
    ' load.
    If Me.PuedeObtenerReciente Then Return Await Me.ObjetoRecienteAsync(token)
    Return Nothing
  End Function

#Region "Privados"

  Private _Fecha As Date
  Private _Anclado As Boolean

#End Region


End Class
