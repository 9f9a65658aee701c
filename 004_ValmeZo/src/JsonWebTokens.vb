Imports Microsoft.IdentityModel.Tokens
Imports System.IdentityModel.Tokens.Jwt
Imports System.Security.Claims
Imports Sydadex.Sql

''' <summary>
''' Permite acceder y validar json web tokens
''' </summary>
Public MustInherit Class JsonWebTokens : Implements Sydadex.Sql.IStatic

    ''' <summary>
    ''' One token handler is shared by every validation call.
    ''' </summary>
    Private Shared Handler As New JwtSecurityTokenHandler

    ''' <summary>
    ''' Compara el algorithmo 
    '''  + hash([header] + . + [payload], [sharedKey])
    ''' por el parámetro firmado con la clave pública y devuelve False 
    ''' en caso de no coincidir.
    ''' </summary>
    ''' <param name="publicKey">Clave pública generada por la parte que firmó la cookie, etc...</param>
    ''' <remarks>Una public key es un JSON que pudiera tener este formato:
    ''' {
    ''' "keys": [
    ''' {
    ''' "kty": "<Algoritmo o familia del algoritmo,prg. "RSA">
    ''' "use": "sig", 
    ''' "kid": "1b94c", = identificador o nombre que identifica tal clave
    ''' "n": "vrjOfz9Ccdg...<la clave>...alPk64XHoQiGx86C9c", 
    ''' "e": "AQAB", 
    ''' "alg": "RS256" 
    ''' }]}
    ''' 
    ''' kty: 
    ''' Algoritmos 
    ''' - RSA, 
    ''' Algoritmos asimétricos de clave pública de cifrado y firmado.
    ''' 1. El bloque de firma está precedido de un hash (p.ej. SHA-256)
    ''' 2. Firma: el bloque precedido con el hash se le aplica al RSA
    ''' 3. Verificación de firma:
    ''' a) Se aplica RSA al bloque firmado y se obtiene la firma original
    ''' b) Se elimina la firma a partir del bloque de firma sin firma
    ''' c) Se calcula el hash  del bloque sin firma y se comprueba que es 
    ''' el valor que debe ser.
    ''' - OCT, 
    ''' Algoritmos HMAC con clave secreta
    ''' 1. Construido sobre algoritmos de hash conocidos (p.ej. SHA256).
    ''' 2. Para firmar: se calcula el valor de HMAC (usando hash y clave)
    ''' y se añade al resultado. Se debe guardar la clave y el algoritmo
    ''' usado para generarla
    ''' 3. Para verificar la firma : se calcula el HMAC del bloque comprimido
    ''' sin firma y se comprueba.
    ''' - EC
    ''' Algoritmos de clave pública para firmado y cifrado.
    ''' Se basa en elementos algebraicos -> Curva Elíptica
    ''' 1. Las claves se generan matemáticamente y se guardan en la PrivateKey
    ''' 2. La PublicKey se deriva de la secreta. También se calcula una Z común.
    ''' 3. La firma se compone del cálculo de dos valores que se calculan a partir
    ''' de la clave secreta y el bloque de firma. A esos números se les llama 'R' y 'S'.
    ''' 4. La verificación de la firma usa un algoritmo matemático que emplea la
    ''' clave pública para confirmar que la firma es correcta.
    ''' - X : 
    ''' Algortimos curva elíptica puros y complejos.
    ''' </remarks>
    Public Shared Function IsValidToken(token As String, issuer As String, publicKey As JsonWebKeySet) As Boolean

        ' Expiry and not-before are checked only outside testing mode. The audience is never
        ' checked, and the issuer must equal the given issuer.
        Dim ValidationParameters = New TokenValidationParameters With {
            .ValidateLifetime = Not Sydadex.Sql.CurrentDomain.IsTesting,
            .RequireSignedTokens = True,
            .ValidIssuer = issuer,
            .ValidateIssuerSigningKey = True,
            .ValidateIssuer = True,
            .ValidateAudience = False,
            .IssuerSigningKeyResolver = Function(s As String, signedToken As SecurityToken, identifier As String, parameters As TokenValidationParameters) As IEnumerable(Of SecurityKey)
                                            ' Every key in the set is offered whatever key id the
                                            ' token header names, so the handler tries them in
                                            ' turn.
                                            Return publicKey.Keys
                                        End Function
        }

        ' Any failure is reported as False rather than thrown, whether a bad signature, wrong
        ' issuer, expired lifetime or malformed token.
        Try
            Dim JwtToken As New JwtSecurityToken()
            Handler.ValidateToken(token, ValidationParameters, JwtToken)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decodes the payload without any signature check. Use IsValidToken when the signature
    ''' matters.
    ''' </summary>
    Public Shared Function GetPayload(token As String) As ObjectDictionary
        ' Nothing gives an empty dictionary.
        If token Is Nothing Then Return New ObjectDictionary

        Dim OnlyPayload = Function() As ObjectDictionary
                              Try
                                  ' A token is header.payload.signature, so segment 1 is the
                                  ' payload. Fewer than two segments or undecodable content falls
                                  ' to the catch.
                                  Return token.Split(CChar(".")).ElementAt(1).DecodeBase64.JsonToDictionary
                              Catch ex As Exception
                                  Return New ObjectDictionary
                              End Try
                          End Function

        ' Failed decodes give an empty dictionary too. Each call decodes afresh and stores nothing,
        ' so memory does not grow with the number of distinct tokens seen.
        Return OnlyPayload()

    End Function

End Class
