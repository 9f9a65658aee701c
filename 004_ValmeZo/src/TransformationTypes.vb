''' <summary>
''' Kinds of transformation, visible only inside this assembly because the enum is Friend.
''' </summary>
Friend Enum TransformationTypes
    None
    Replace
    ReplaceChildren
    AddAfter
    AddBefore
    Add
    AddIntermediate
    AddParent
    Remove
    AddClass
    MoveUp
End Enum
