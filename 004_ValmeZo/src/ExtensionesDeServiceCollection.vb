Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Cors.Infrastructure
Imports Microsoft.Extensions.DependencyInjection

Public Module ExtensionesDeServiceCollection
    Const AllOriginsPolicy = "AllOrigins"

    <Runtime.CompilerServices.Extension>
    Public Sub AddCorsAllOrigins(services As IServiceCollection)
        ' Registers the CORS services together with the named policy, so this must run during
        ' service setup before UseCorsAllOrigins can find the policy by name.
        services.AddCors(Sub(options As CorsOptions)
                             options.AddPolicy(AllOriginsPolicy, Sub(builder As CorsPolicyBuilder)
                                                                     builder.AllowAnyOrigin()
                                                                     ' Preflight requests asking for any request header
                                                                     ' other than these two are not granted.
                                                                     builder.WithHeaders("Content-Type", "Authorization")
                                                                     ' Splitting the comma list yields seven method
                                                                     ' names; any method outside them, such as TRACE, is
                                                                     ' left out of the policy.
                                                                     builder.WithMethods("DELETE,GET,HEAD,OPTIONS,PATCH,POST,PUT".Split(",").ToArray)
                                                                 End Sub)
                         End Sub)
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Sub UseCorsAllOrigins(app As IApplicationBuilder)
        ' Uses the same policy name registered by AddCorsAllOrigins; in ASP.NET Core it belongs
        ' after UseRouting and before UseAuthorization.
        app.UseCors(AllOriginsPolicy)
    End Sub

End Module
