' Names the catalog selection sources: local or server.
Namespace Reports

    Public Enum VistasSeleccionCatalogo

        Local
        Server

    End Enum

End Namespace
