' Exposes shared service instances, each created once during class initialisation by
' CurrentDomain.CreateConcreteType for its interface. Callers reach the concrete implementations
' without naming them. The fields initialise in declaration order.
Imports Sydadex.Sql

Public Class Statics

    Public Shared ReadOnly AwsAmazon As IAwsAmazon = CurrentDomain.CreateConcreteType(Of IAwsAmazon)()
    Public Shared ReadOnly OperatingSystem As IOperatingSystem = CurrentDomain.CreateConcreteType(Of IOperatingSystem)()
    Public Shared ReadOnly Keyboard As IKeyboard = CurrentDomain.CreateConcreteType(Of IKeyboard)()

    ''' <summary>
    ''' Held in a private field behind a read-only property, unlike the other services, which are
    ''' public ReadOnly fields. The field itself is not ReadOnly.
    ''' </summary>
    Private Shared _PrintableReportService As IPrintableReportService = CurrentDomain.CreateConcreteType(Of IPrintableReportService)()
    Public Shared ReadOnly Property PrintableReportService As IPrintableReportService
        Get
            Return _PrintableReportService
        End Get
    End Property

    Public Shared ReadOnly MarkdownConverter As IMarkdownConverter = CurrentDomain.CreateConcreteType(Of IMarkdownConverter)()
    Public Shared ReadOnly Github As IGithub = CurrentDomain.CreateConcreteType(Of IGithub)()
    Public Shared ReadOnly Calendas As ICalendas = CurrentDomain.CreateConcreteType(Of ICalendas)()
    Public Shared ReadOnly IanaTimeZone As IIanaTimeZone = CurrentDomain.CreateConcreteType(Of IIanaTimeZone)()
    Public Shared ReadOnly Translate As ITranslate = CurrentDomain.CreateConcreteType(Of ITranslate)()

End Class
