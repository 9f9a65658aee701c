''' <summary>
''' A binding's read-only site type plus a settable user group.
''' </summary>
Public Interface IBindingProperties

    ReadOnly Property Type As SiteTypes

    Property Users As IUserGroup

End Interface
