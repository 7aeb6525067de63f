''' <summary>
''' Public globals of the library.
''' </summary>
Public Module ModGlobal

    ''' <summary>
    ''' The ClsGlobal most recently created; ClsGlobal.New sets it.
    ''' </summary>
    Public GlobalObj As ClsGlobal

End Module
