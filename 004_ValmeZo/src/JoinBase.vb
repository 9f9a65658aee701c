Imports System.ComponentModel
Imports Sydadex.Sql
Imports ValmeZo.Language

''' <summary>
''' The Predicate getter returns Nothing whenever either using-column list has entries. The setter
''' still stores the value, so clearing both lists brings the stored predicate back.
''' </summary>
<SerializationPriority(SerializationPriorities.High)>
Public Class JoinBase
    Implements ICommonJoin

    Private _Predicate As IExpression

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Si tiene valor te indica que la relación ha sido verificada con el catálogo existente.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RelacionVerificada As EventHandler Implements ICommonJoin.RelacionVerificada

    Public Property JoinType As JoinType Implements ICommonJoin.JoinType
    ''' <summary>
    ''' Predicado que se implementa en lla cláusula ON
    ''' </summary>
    Public Property Predicate As IExpression Implements IJoin.Predicate
        Get
            'Si se definen usingcolumns el predicado en el método GetPredicate se calcula a partir de ellos, porque 
            'si están definidos se desprecia la propiedad Predicate.
            If UsingColumnsTable1.IsNullOrEmpty AndAlso UsingColumnsTable2.IsNullOrEmpty Then
                Return _Predicate
            Else
                Return Nothing
            End If
        End Get
        Set(value As IExpression)
            _Predicate = value
        End Set
    End Property
    ''' <summary>
    ''' Columnas que se van a usar para crear el predicado sobre la primera tabla relacionada
    ''' </summary>
    ''' <remarks></remarks>
    Public Property UsingColumnsTable1 As IEnumerable(Of String) Implements IJoin.UsingColumnsTable1
    ''' <summary>
    ''' Columnas que se van a usar para crear el predicado sobre la segunda tabla relacionada
    ''' </summary>
    ''' <remarks></remarks>
    Public Property UsingColumnsTable2 As IEnumerable(Of String) Implements IJoin.UsingColumnsTable2
    Public ReadOnly Property TieneError As Boolean Implements ICommonJoin.TieneError
        Get
            ' A join verified through a foreign key gets ResultType Nothing, so it never counts as
            ' an error.
            Return EstaVerificado AndAlso VerificationResult.ResultType <> ExecutionResultType.Nothing
        End Get
    End Property
    Public ReadOnly Property EstaVerificado As Boolean Implements ICommonJoin.EstaVerificado
        Get
            Return VerificationResult IsNot Nothing
        End Get
    End Property

    Public Overridable Function Table1() As ITable Implements ICommonJoin.Table1, IJoin.Table1
        Return Catalog.FindTableByAlias(TableAlias1)
    End Function
    Public Overridable Function Table2() As ITable Implements ICommonJoin.Table2, IJoin.Table2
        Return Catalog.FindTableByAlias(TableAlias2)
    End Function
    Public Property TableAlias1 As String Implements ICommonJoin.TableAlias1
    Public Property TableAlias2 As String Implements ICommonJoin.TableAlias2
    Public Property Catalog As ICatalog Implements ICommonJoin.Catalog
    Public Property VerificationResult As JoinVerification Implements ICommonJoin.VerificationResult
    ''' <summary>
    ''' Cuando es False se fuerza la verificación incluso de relaciones vinculadas por claves foráneas.
    ''' </summary>
    Public Property AvoidVerification As Boolean Implements ICommonJoin.AvoidVerification
    Public Property Priority As Integer Implements ICommonJoin.Priority


    ''' <summary>
    ''' The forward key is always tried first. The inverse direction is searched when no
    ''' forward key is found.
    ''' </summary>
    Public Function GetFKAnyDirection() As IForeignKey Implements ICommonJoin.GetFKAnyDirection
        Dim Fwd = GetFK()
        If Fwd IsNot Nothing Then Return Fwd
        Return GetInverseFK()
    End Function
    Public Function IsUsingForeignKey() As Boolean Implements ICommonJoin.IsUsingForeignKey
        Return GetFKAnyDirection() IsNot Nothing
    End Function
    Public Function IsReferencialIntegrityVerifiedByFK() As Boolean Implements ICommonJoin.IsReferencialIntegrityVerifiedByFK
        ' AndAlso binds tighter than OrElse. This reads as Inner, or NoDefinido with a
        ' non-nullable key.
        Return IsUsingForeignKey() AndAlso
            (JoinType = JoinType.Inner _
             OrElse JoinType = JoinType.NoDefinido AndAlso Not GetFKAnyDirection.IsNullable
            )
    End Function

    Protected Function GetFK() As IForeignKey
        Return GetFK(False)
    End Function

    Private Function GetInverseFK() As IForeignKey
        Return GetFK(True)
    End Function

    ''' <summary>
    ''' Returns Nothing when either table is missing from the catalogue. Column names on both sides
    ''' are lowercased before comparing, so case differences never block a match.
    ''' </summary>
    Private Function GetFK(inverse As Boolean) As IForeignKey
        Dim t1 As ICommonTable = Table1()
        Dim t2 As ICommonTable
        Dim c1, c2 As IEnumerable(Of String)
        If Not inverse Then
            t1 = Table1()
            t2 = Table2()
            c1 = UsingColumnsTable1.EmptyIfNull.ToLower
            c2 = UsingColumnsTable2.EmptyIfNull.ToLower
        Else
            t1 = Table2()
            t2 = Table1()
            c1 = UsingColumnsTable2.EmptyIfNull.ToLower
            c2 = UsingColumnsTable1.EmptyIfNull.ToLower
        End If

        ' Only keys declared on t1 are scanned. With inverse True, t1 is Table2, so the key
        ' declared on the second table is found.
        For Each fk In (t1?.ForeignKeys).EmptyIfNull
            If t2 IsNot Nothing And fk.ReferencedTableName.EsEquivalente(t2?.TableName) _
              AndAlso fk.ColumnNames.ToLower.TieneLoMismo(c1) _
              AndAlso fk.ReferencedColumnNames.ToLower.TieneLoMismo(c2) Then Return fk
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Verifica la relación contra el catálogo existente de objetos de sql server.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Verify() Implements ICommonJoin.Verify
        Dim Launched = False

        ' Clearing a result that is already Nothing raises no event.
        If AvoidVerification Then
            'has pedido no verificar. Si no estaba verificado 
            Launched = VerificationResult IsNot Nothing
            VerificationResult = Nothing

        ElseIf IsReferencialIntegrityVerifiedByFK() Then
            'Pasas de verificar porque las tablas están enlazados con una FK que es inner o es no nula.
            'No pasas de verificar si tenemos una verificación por duración. O si es NO NULL pero ya verificamos
            'hace un tiempo y forzamos reverificar.
            Launched = VerificationResult Is Nothing OrElse VerificationResult.Duration.HasValue
            VerificationResult = New JoinVerification(Literals.ThisJoinHasReferentialIntegrityInTheDatabaseItsCorrectionIsAssured,
                                              ExecutionResultType.Nothing, Nothing)
        Else
            'Comprobamos con el motor solo si no hay referential integrity por FK.
            Launched = True
            VerificationResult = Me.Check(Catalog.Cast(Of ICommonCatalog).DataSourceEfectivo)    'Execute verification
        End If

        If Launched Then RaiseEvent RelacionVerificada(Me, EventArgs.Empty)
    End Sub

End Class
