Imports Sydadex.Sql

''' <summary>
''' Join of a catalog, with its verification against the database.
''' </summary>
<SDL("JOIN")>
Public Interface ICommonJoin
    Inherits IJoin

    ''' <summary>
    ''' Shadows hides IJoin's members of the same name, so code holding an ICommonJoin binds to
    ''' these two functions and gets ITable results, while code holding an IJoin still reaches the
    ''' base ones.
    ''' </summary>
    Shadows Function Table1() As ITable
    Shadows Function Table2() As ITable
    Property Priority As Integer
    Property AvoidVerification As Boolean
    Property VerificationResult As JoinVerification
    ReadOnly Property TieneError As Boolean
    ReadOnly Property EstaVerificado As Boolean
    Event RelacionVerificada As EventHandler
    Function GetFKAnyDirection() As IForeignKey
    Function IsUsingForeignKey() As Boolean
    Function IsReferencialIntegrityVerifiedByFK() As Boolean
    Sub Verify()
End Interface
