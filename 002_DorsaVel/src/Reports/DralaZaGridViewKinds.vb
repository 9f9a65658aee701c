' Names three grid view kinds: table, card and hierarchical.
Namespace Reports

    Public Enum DralaZaGridViewKinds

        Table
        Card
        Hierarchical

    End Enum

End Namespace
