' Two logged-user profile views, numbered 0 and 1 in declared order.
Namespace Paneles
    Public Enum PanelLoggedUserProfileViews

        Profile
        Projects

    End Enum
End Namespace
