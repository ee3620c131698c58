' Plain stand-in for the CAD system's interop constants, not the host: only what this program uses.

Namespace SolidEdgeConstants_PBU
    ''' <summary>
    ''' The kinds of item in a document's variable table.
    ''' </summary>
    Public Enum ObjectType
        Dimension = 488188096
        Variable = 1984425411
    End Enum
End Namespace
