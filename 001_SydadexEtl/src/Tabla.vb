Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Entidad Tabla
''' </summary>
<TipoCreate(Sql.InstructionType.CreateTable)>
Public Class Tabla
    Inherits TableStatementInfo

    Public Sub New(file As SydadexFile, i As Sql.IStatement)
        MyBase.New(file, i)
    End Sub
    Public Shadows ReadOnly Property IsAutocreatedTable As Boolean
        Get
            ' Any instruction that is not a CREATE TABLE counts as auto-created; such tables
            ' have no fact-table flag and no foreign tables.
            Return TypeOf Me.Instruccion IsNot Sql.ICreateTable
        End Get
    End Property

    Public Overrides ReadOnly Property Icon As Images16
        Get
            If IsAutocreatedTable Then
                Return Images16.table_16x16
            Else
                ' The cast holds here because auto-created tables were handled above.
                If CType(Me.Instruccion, Sql.ICreateTable).IsFactTable Then
                    Return Images16.DataTable_Yellow_16x16
                Else
                    Return Images16.table_16x16
                End If
            End If
        End Get
    End Property

    Public Function TablasForaneas() As IEnumerable(Of String)
        If IsAutocreatedTable Then
            Return {}
        Else
            Dim createTable = CType(Me.Instruccion, Sql.ICreateTable)
            If createTable IsNot Nothing Then
                Return createTable.ForeignTables()
            Else
                Return {}
            End If
        End If
    End Function

    Public Overrides Function GetInstructionType() As String
        If IsAutocreatedTable Then
            Return Common.Language.Literals.Table
        Else
            If CType(Me.Instruccion, Sql.ICreateTable).IsFactTable Then
                Return Common.Language.Literals.FactTable
            Else
                Return Common.Language.Literals.Table
            End If
        End If
    End Function

    ''' <summary>
    ''' Yields tables whose foreign tables name this one, then procedures and functions that
    ''' reference it by name. A table with several foreign keys to this one is yielded once per
    ''' key.
    ''' </summary>
    Public Iterator Function Dependencias() As IEnumerable(Of StatementInfo)
        'Tal vez sean lo mismo. Nos quedamos con Dependencias, pero, el objetivo inicial de esta función es
        'añadir esta hoja a todas las que dependen de ella.
        For Each tbl In Project.AllTables()
            With tbl
                For Each foraneTabla In .TablasForaneas()
                    If foraneTabla.EsIgualA(Me.Name) Then
                        Yield tbl
                    End If
                Next
            End With
        Next

        For Each prc In Project.AllProcedures()
            If prc.ContieneReferenciaA(Name) Then
                Yield prc
            End If
        Next


        For Each fnc In Project.AllFunctions()
            If fnc.ContieneReferenciaA(Name) Then
                Yield fnc
            End If
        Next
    End Function

    ''' <summary>
    ''' Depth first: each dependent table's own dependents come before it, and the root comes
    ''' last only when incluirRoot is set. Nothing is deduplicated, so a table reached by two
    ''' paths appears twice; a table already on the path (a key to itself or back to a table
    ''' before it) is not followed again.
    ''' </summary>
    Public Iterator Function TodasLasTablasDependientes(incluirRoot As Boolean, Optional camino As IEnumerable(Of Tabla) = Nothing) As IEnumerable(Of Tabla)

        'Tal vez sean lo mismo. Nos quedamos con Dependencias, pero, el objetivo inicial de esta función es
        'añadir esta hoja a todas las que dependen de ella.
        'Pero no incluye procedimientos almacenados, por ahora

        For Each dependencia In Me.Dependencias()
            ' Procedures and functions from Dependencias are skipped.
            If TypeOf dependencia Is Tabla AndAlso dependencia IsNot Me AndAlso Not camino.EmptyIfNull.Contains(dependencia) Then
                ' Passes False so each dependent table is yielded once, by the line below, not
                ' also by its own call.
                For Each dependiente In CType(dependencia, Tabla).TodasLasTablasDependientes(incluirRoot:=False, camino.EmptyIfNull.Append(Me))
                    Yield dependiente
                Next
                Yield CType(dependencia, Tabla)
            End If
        Next
        If incluirRoot Then
            Yield Me
        End If

    End Function


End Class
