Public Class SydadexAnalysisServerProperties
    Implements IBindingProperties

    Public Sub New()
        ' Type is read-only, so every instance keeps SydadexAnalysisServer.
        Me.Type = SiteTypes.SydadexAnalysisServer
    End Sub
    Public ReadOnly Property Type As SiteTypes Implements IBindingProperties.Type
    Public Property Users As IUserGroup Implements IBindingProperties.Users
End Class
