' Base for each parsed statement in the project: it keeps the instruction and the file it came
' from, and derives the name, type, icon, location and references from the instruction. Subclasses
' supply the type text and may replace the icon and the duplicate check. Duplicate detection scans
' the project reached through the file.
Imports Crono.Sql

Public MustInherit Class InstruccionBase

    Public ReadOnly Instruccion As IInstruccion
    Public ReadOnly Property CronoFile As CronoFile
    Public MustOverride Function GetInstructionType() As String

    Sub New(file As CronoFile, i As IInstruccion)
        Instruccion = i
        _CronoFile = file
    End Sub

    Public ReadOnly Property HasParent As Boolean
        Get
            ' A statement directly under a top-level script counts as having no parent. Under a
            ' nested script, or under any other parent, it counts as having one.
            Return Not IsNothing(Instruccion.Parent) AndAlso (Instruccion.Parent.Type <> InstructionType.SCRIPT OrElse Not IsNothing(Instruccion.Parent.Parent))
        End Get
    End Property

    Public Overridable ReadOnly Property Icon As Common.Images16
        Get
            Return Common.Images16.Databasetable
        End Get
    End Property

    Public ReadOnly Property Type As String
        Get
            Return GetInstructionType()
        End Get
    End Property

    Public ReadOnly Property Project As Proyecto
        Get
            Return CronoFile.Project
        End Get
    End Property

    Public Overridable ReadOnly Property Name As String
        Get
            If IsNothing(Instruccion.MainIdentifier) Then
                ' A statement without a main identifier falls back to its type's description.
                Return Instruccion.Type.DescriptionAttribute
            Else
                Return Instruccion.MainIdentifier.FullName
            End If
        End Get

    End Property

    Private _Referencias As List(Of IIdentifier)
    Public Function Referencias() As List(Of IIdentifier)
        ' Identifiers are read once and cached, so later calls return the same list even if the
        ' instruction changes.
        If _Referencias Is Nothing Then
            _Referencias = Instruccion.Identifiers
        End If

        Return _Referencias

    End Function

    Public Function ContieneReferenciaA(nombreCompleto As String) As Boolean
        Return Referencias().Any(Function(s)
                                     Return s.FullName.EsIgualA(nombreCompleto)
                                 End Function)
    End Function

    Public ReadOnly Property NameInvariant As String
        Get
            Return Name.ToUpperInvariant
        End Get
    End Property

    Public ReadOnly Property MainIdentifier As IIdentifier
        Get
            Return Instruccion.MainIdentifier
        End Get
    End Property

    Public ReadOnly Property TipoCreate As InstructionType
        Get
            Return Instruccion.Type
        End Get
    End Property

    Public ReadOnly Property Location As Location
        Get
            Return Instruccion.Location
        End Get
    End Property

    Public Overridable Function EstaRepetido() As Boolean
        For Each f In Me.Project.CronoFiles
            For Each i In f.Instrucciones
                ' A duplicate is another instance of the same statement type, in any file of the
                ' project, whose main identifier matches this name.
                If i IsNot Instruccion AndAlso i.Type = TipoCreate AndAlso i.MainIdentifier.EsIgualA(Name) Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    Public Function ExisteFicheroCreate() As Boolean
        Return CronoFile?.FileInfo.ExistsNow
    End Function

    Public Function CronoSql() As String
        Return Instruccion.CronoSql()
    End Function

    Public Overrides Function ToString() As String
        ' Gives only the first line of the statement text, for compact display.
        Return Instruccion.ToString.Lineas.FirstOrDefault
    End Function

End Class
