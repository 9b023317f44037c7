Module GlobaleEnums

    ''' <summary>
    ''' Indent levels of Protokoll (nStufe, 30 spaces each) for the kinds of log entries.
    ''' </summary>
    Enum LogArt As Short
        Orders = 3
        Dplg = 4
    End Enum

End Module
