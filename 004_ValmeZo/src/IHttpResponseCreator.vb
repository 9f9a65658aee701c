Imports System.Net.Http

''' <summary>
''' Whatever answers a routed request: a CML page, a resources folder, an XML export... It gets
''' the requested path and the engine prepared for the request, and builds the whole response.
''' </summary>
Public Interface IHttpResponseCreator

    Function GetResponse(path As PathString, engine As EngineContext) As HttpResponseMessage

End Interface
