' A control holding a RegisteredServer, an updating flag and the command that starts the update.
Imports ValmeZo

Public Interface IUpdateRegisteredServerControl
    Property Server As RegisteredServer
    Property IsUpdating As Boolean
    ReadOnly Property UpdateCommand As Comando
End Interface
