' Names the cube property views: property list, SQL text or diagram.
Namespace Reports
    Public Enum CubePropertiesView

        Properties
        SQL
        Diagram

    End Enum

End Namespace
