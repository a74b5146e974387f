''' <summary>
''' One custom property of a component: its title and its value (DataUtils.GetCustomDefined fills them from a DEF file).
''' </summary>
Public Structure tCustomData
    Public strTitle As String
    Public strValue As String
End Structure
