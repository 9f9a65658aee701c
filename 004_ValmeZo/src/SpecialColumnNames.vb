''' <summary>
''' Columns with special meaning, where each description gives the literal column name, with casing
''' exactly as written.
''' </summary>
Public Enum SpecialColumnNames
    <NonTranslatableDescriptionAttribute("item")> Item
    <NonTranslatableDescriptionAttribute("order")> Order
    <NonTranslatableDescriptionAttribute("Id")> Id
    <NonTranslatableDescriptionAttribute("IdParent")> IdParent
End Enum
