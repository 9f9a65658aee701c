' Five environment information views, numbered 0 to 4 in declared order.
Namespace Paneles
    Public Enum PanelEnvironmentInformationViews

        Runtime
        User
        Server
        Document
        Installation

    End Enum
End Namespace
