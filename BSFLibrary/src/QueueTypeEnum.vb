''' <summary>
''' Only chooses which value in one key's sorted bucket leaves first.
''' </summary>
Public Enum QueueTypeEnum As Integer
    LIFO = 0 'last-in-first-out
    FIFO = 1 'first-in-first-out
End Enum
