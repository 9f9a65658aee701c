''' <summary>
''' Signature for code that turns an ASP.NET Core HttpContext into an HttpResponseMessage.
''' </summary>
Public Delegate Function HttpResponseMessageDelegate(context As Microsoft.AspNetCore.Http.HttpContext) As System.Net.Http.HttpResponseMessage
