''' <summary>
''' Declares two enumerations: three ways of connecting and six kinds of block.
''' </summary>
Public Enum ConnectWayEnum
    Connected
    Disconnect
    Both
End Enum
Public Enum BlockTypeEnum
    Initiator
    Connector
    Declarator
    Terminator
    Decision
    Other
End Enum
