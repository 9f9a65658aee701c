' Maps incoming HTTP requests to the API controller method that handles them, and generates a
' TypeScript client plus interfaces for the API's types. Endpoints are collected once from the
' entry assembly into a shared list. GetMethod filters that list first by route, then by HTTP
' verb. TypescriptApi writes the generated client code, then one interface per distinct non-secret
' return type, then one per remaining single-parameter type.
Imports System.Net.Http
Imports Microsoft.AspNetCore.Http
Imports Microsoft.AspNetCore.Mvc
Imports System.Reflection
Imports System.Text
Imports Crono.Sql

Public MustInherit Class WebApp
    Implements IStatic

    ''' <summary>
    ''' This is declared before Endpoints because shared field initializers run in textual order,
    ''' and Endpoints reads Assembly.
    ''' </summary>
    Public Shared ReadOnly Assembly As Assembly = CurrentDomain.EntryAssembly

    Public Shared Property Endpoints As List(Of MethodInfo) = Assembly.ApiControllerEndpoints()

    Public Shared Function TryGetMethod(request As HttpRequest) As MethodInfo
        Try
            Return GetMethod(request)
        Catch ex As Exception
            ' Every failure, including route-not-found and method-not-allowed, becomes Nothing
            ' here.
            Return Nothing
        End Try
    End Function

    Public Shared Function GetMethod(context As HttpContext) As MethodInfo
        Return GetMethod(context.Request)
    End Function
    Public Shared Function GetMethod(request As HttpRequest) As MethodInfo
        Return GetMethod(request.Path, request.Method.ToHttpMethod)
    End Function
    Public Shared Function GetMethod(path As String, httpMethod As HttpMethod) As MethodInfo

        ' Matching routes are sorted by descending Precedence. The verb filter below keeps that
        ' order, so First returns the highest-precedence match.
        Dim methods = Endpoints.Select(Function(method) New With {method, .att = method.RouteAttribute}).
            Where(Function(a) a.att.IsMatch(path)).OrderByDescending(Function(a) a.att.Precedence).Select(Function(a) a.method).ToList
        ' There are two distinct errors: no route matches the path at all, or routes match but
        ' none uses this verb. For example, a GET to a path declared only for POST throws
        ' MethodNotAllowedApiException.
        If methods.IsEmpty Then Throw New RouteNotFoundApiException
        methods = methods.Where(Function(method) method.HttpMethodAtttribute = httpMethod).ToList
        If methods.IsEmpty Then Throw New MethodNotAllowedApiException(path)


        Return methods.First
    End Function

    Public Shared ReadOnly Property TypescriptApi As String
        Get
            Dim languageId As Integer = 1
            Dim builder As New StringBuilder
            Dim generator = LanguageGenerator.Create(languageId)
            builder.AppendLine("Este código ha sido generado automáticamente por Crono API (NO DEBE modificarse manualmente)".ToJavascriptCommentTitle)
            builder.AppendLine("import Web from '@/static/Web'")
            builder.AppendLine(generator.GetControllersClient("Api", EntryAssembly.Assembly))

            'Schema
            builder.AppendLine(Language.Literals.AllTypesOfCronoApi.ToJavascriptCommentTitle)
            Dim allEndpoints As List(Of MethodInfo) = Endpoints
            ' Endpoints marked with SecretAttribute contribute no return type, and endpoints whose
            ' BasicReturnType is Nothing are dropped.
            Dim returnTypes = allEndpoints.Where(Function(e) Not e.HasAttribute(Of SecretAttribute)).Select(Function(e) New With {e, .endpointType = e.BasicReturnType}).Where(Function(a) a.endpointType IsNot Nothing).Select(Function(a) a.endpointType).Distinct.OrderBy(Function(t) t.Name)
            For Each t In returnTypes
                builder.AppendLine(t.TypeScriptInterface)
                builder.AppendLine()
                builder.AppendLine()
            Next
            ' Only endpoints with exactly one parameter contribute. Endpoints with more than one
            ' are skipped. Types already written as return types are skipped.
            Dim parameterTypes = allEndpoints.Select(Function(e) New With {e, .singleType = If(e.GetParameters.Length = 1, e.GetParameters(0).ParameterType, Nothing)}).Where(Function(a) Not returnTypes.Contains(a.singleType)).Select(Function(a) a.singleType).SkipNulls.Distinct.OrderBy(Function(t) t.Name)
            For Each t In parameterTypes
                builder.AppendLine(t.TypeScriptInterface)
                builder.AppendLine()
                builder.AppendLine()
            Next
            Return builder.ToString
        End Get
    End Property

End Class
