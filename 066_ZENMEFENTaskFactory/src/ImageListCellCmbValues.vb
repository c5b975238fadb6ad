''' <summary>
''' Image indexes of the parameter combo box items: input column, user variable, system variable.
''' </summary>
Public Enum ImageListCellCmbValues
    Column = 0
    Variable = 1
    SystemVariable = 2
End Enum
