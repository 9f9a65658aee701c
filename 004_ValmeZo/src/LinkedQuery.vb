' Extends Query so that queries can nest as a tree of children, each linked to its parent. Setting
' Items gives every child this query as its Parent, and AllParents and ParentKeys walk up that
' chain. The key columns of all ancestors are put in front of the query's own columns in the
' select clause. SydadexSql joins the enabled, compatible predicates with AND, builds the SQL,
' adds the parameter header and then the guids.
Imports Sydadex.Sql

<SerializationPriority(SerializationPriorities.FieldsFirst)>
Public Class LinkedQuery
   Inherits Query
   Implements ILinkedQuery

   Public Property LinkedQueries As LinkedQueries

   Private _Items As IEnumerable(Of ILinkedQuery)
   Public Overloads Property Items As IEnumerable(Of ILinkedQuery) Implements ILinkedQuery.Items
      Get
         Return _Items
      End Get
      Set(value As IEnumerable(Of ILinkedQuery))
         ' Each child is given this query as Parent before the list is stored, so its ancestor
         ' walk passes through this query.
         value.EmptyIfNull.ForEach(Sub(lq As LinkedQuery) lq.Parent = Me)
         _Items = value
      End Set
   End Property

   Public Property Parent As LinkedQuery Implements ILinkedQuery.Parent

   ''' <summary>
   ''' Maps the interface Name onto the inherited Name, so both always hold the same value.
   ''' </summary>
   Private Property ILinkedQuery_Name As String Implements ILinkedQuery.Name
      Get
         Return Me.Name
      End Get
      Set(value As String)
         Me.Name = value
      End Set
   End Property

   Public Sub New()

   End Sub
   Public Sub New(ByVal query As IQuery)
      ' Copies through a serialize and deserialize round trip; a Nothing query or a Nothing
      ' serialization leaves an empty instance.
      If query Is Nothing Then Return
      Dim strSerialized = query.SydadexSerialize
      If strSerialized Is Nothing Then Return
      strSerialized.SydadexDeserializeInto(Me, Nothing)
   End Sub

   Public Sub New(ByVal cat As ICommonCatalog, ByVal sql As String)
      MyBase.New(cat, sql)
   End Sub

   Public Function ParentKeys() As IEnumerable(Of QueryColumn) Implements ILinkedQuery.ParentKeys
      ' Ancestors come nearest first, so a grandchild whose parent has key P and grandparent has
      ' key G gets [P, G]; ToList builds the result once.
      Return (From parent In AllParents From c In parent.Columns Where c.IsKey() Select c).ToList()
   End Function

   Public Iterator Function AllParents() As IEnumerable(Of LinkedQuery) Implements ILinkedQuery.AllParents
      ' A root query yields nothing, and the recursion ends there.
      If Parent Is Nothing Then Return
      Yield Parent
      For Each ancestor In Parent.AllParents()
         Yield ancestor
      Next
   End Function

   Protected Overrides Function OverrideColumnsOnSelectClause() As IEnumerable(Of QueryColumn)
      ' Ancestor keys come before the query's own columns in the select clause.
      Return Me.ParentKeys.Concat(CType(Columns, IEnumerable(Of QueryColumn)))
   End Function

   Public Overrides Function SydadexSql() As String
      Dim strFilters As String = Nothing
      ' Without LinkedQueries or Predicates, strFilters stays Nothing.
      If LinkedQueries?.Predicates IsNot Nothing Then
         Dim activeFilters = LinkedQueries?.Predicates?.EmptyIfNull _
              .Select(Of PredicateBase)(Function(p) CType(p, PredicateBase)) _
              .Where(Function(p) p.IsEnabled AndAlso EsCompatibleCon(p))
         strFilters = TiposUnionFiltros.[And].ConcatFilters(activeFilters)
      End If
      Dim qry As String
      Dim params = ParameterDependent?.Parameters?.EmptyIfNull
      qry = SydadexSqlSinGuids(strFilters)
      ' The parameter header is added before the guids are added.
      qry = params.AttachHeaderTo(qry)
      Return ExtensionesDeCatalogo.AddGuids(Catalog, qry)
   End Function

End Class
