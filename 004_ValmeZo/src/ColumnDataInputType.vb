' How a column takes input, each choice with a Language.Literals key: none (value 0), free text, a
' drop-down, a popup window or a custom popup.
Imports Sydadex.Sql

Public Enum ColumnDataInputType
    <Description(GetType(Language.Literals), "WithoutDataInput")>
    None
    <Description(GetType(Language.Literals), "ManualEntry")>
    FreeText
    <Description(GetType(Language.Literals), "DropDownSelector")>
    LovCombobox
    <Description(GetType(Language.Literals), "PopupWindow")>
    LovWindow
    <Description(GetType(Language.Literals), "CustomPopupWindow")>
    SqlWindow
End Enum
