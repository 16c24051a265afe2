' Combo box styles: simple, editable drop-down, or a drop-down list without editing.
Namespace ZenleLixAvdPropertyGrid
    Public Enum DropDownStyleType
        [Simple]
        DropDown
        DropDownList
    End Enum
End Namespace
