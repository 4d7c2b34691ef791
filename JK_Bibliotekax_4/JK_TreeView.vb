''' <summary>
''' Status-tree enumerations: a node's outcome, and level 2 for the children of the last top-level
''' node.
''' </summary>
Public Module JK_TreeView

    Public Enum _TN_Status
        Wykonano
        Blad
    End Enum

    Public Enum _TN_Poziom
        _2 = 2
    End Enum

End Module
