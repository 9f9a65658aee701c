' Modes of the SDL editor: SQL text or SDL text.
Namespace View
Public Enum SDLEditorViews
    SQL
    SDL
End Enum
End Namespace
