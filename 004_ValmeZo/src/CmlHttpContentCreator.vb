''' <summary>
''' Builds the HTTP response for a request by finding the converter matching the requested id in the
''' element tree. Action converters run and return their own response. Every other converter must
''' evaluate to exactly one node, which becomes a file response, an HTML page or a plain-text
''' response depending on its kind.
''' </summary>
Public Class CmlHttpContentCreator
    Implements IHttpResponseCreator

    Public Const PartialPageIdParameter As String = "id"

    ReadOnly Element As Sql.ICmlElement

    Public Sub New(element As Sql.ICmlElement)
        Me.Element = element
    End Sub

    Public Function GetResponse(path As PathString, engine As EngineContext) As Net.Http.HttpResponseMessage Implements IHttpResponseCreator.GetResponse
        Dim response As Net.Http.HttpResponseMessage

        Dim req As ServerRequest = engine.CurrentRequest
        Dim listComponents = engine.CurrentComponents
        Dim conv As CmlConverter = Me.Element.GetCmlConverterById(req.RequestedId, engine)
        If TypeOf conv Is CmlActionConverter Then
            response = conv.Cast(Of CmlActionConverter).Execute(engine)
        Else

            Dim mili = req.RequestTime.MilisecondsElapsed

            ' Single throws when evaluation yields zero or several nodes, so any converter reached
            ' here must produce exactly one.
            Dim singleElement As Xml.Linq.XNode = conv.Evaluate(engine).Single
            If singleElement.IsFileNode Then
                response = CmlFileConverter.GetResponse(singleElement)
            ElseIf TypeOf singleElement Is Xml.Linq.XElement Then
                Dim root As Xml.Linq.XElement = DirectCast(singleElement, Xml.Linq.XElement)
                ' Outside testing, the creation time is recorded and the root gets a
                ' data-queryCount attribute holding the number of SQL statements executed for this
                ' engine so far.
                If req IsNot Nothing AndAlso Not Sql.CurrentDomain.IsTesting Then
                    req.ResponseCreationTime = Date.Now
                    root.AddAttribute("data-queryCount", engine.AllSqlExecuted.Count)
                End If
                Dim resDoc As Xml.Linq.XDocument = root.ToXDocument
                ' Transformations are applied to the whole document before it is serialized as
                ' HTML with status 200.
                resDoc.ApplyTransformations
                response = resDoc.ToHtmlResponseMessage(Net.HttpStatusCode.OK)
            ElseIf TypeOf singleElement Is Xml.Linq.XText Then
                response = singleElement.Cast(Of Xml.Linq.XText).ToTextResponseMessage(Net.HttpStatusCode.OK)
            Else
                ' Any other node type, such as a comment, is rejected with an exception naming its
                ' type.
                Throw New Sql.SydadexException(String.Format(Language.Literals.NotSupportedResponseParameterBetweenParentheses, singleElement.GetType.ToString))
            End If
        End If

        Return response

    End Function

End Class
