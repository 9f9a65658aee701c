Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

''' <summary>
''' Creates and edits authorizations whose user or group is chosen from the Active Directory.
''' </summary>
Public Class ActiveDirectoryUserAuthorizationsManager

    ''' <summary>
    ''' A new authorization, or Nothing when the dialog is cancelled.
    ''' </summary>
    Public Function NewAuthorization() As IAuthorization
        Dim auth As New Authorization
        Return If(Edit(auth), auth, Nothing)
    End Function

    ''' <summary>
    ''' Edits the authorization in place; True when the dialog is accepted.
    ''' </summary>
    Public Function Edit(auth As IAuthorization) As Boolean
        Return VentanaBase.MostrarVentana(New PanelAutorizacionDesdeActiveDirectory(auth))
    End Function

End Class
