''' <summary>
''' Module holding shared string constants for the GUI code.
''' </summary>
Module mConst
    Public Const FIELD_SELECTION = "selection"
End Module
