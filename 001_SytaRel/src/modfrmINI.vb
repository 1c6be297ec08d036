Module modfrmINI

    ''' <summary>
    ''' This is a Const, so changing test mode needs a rebuild.
    ''' </summary>
    Public Const bTestForm As Boolean = False  ' Im "Testmode"

End Module
