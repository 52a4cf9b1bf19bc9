''' <summary>
''' Open and close half of a hazard file's contract. Close should release whatever OpenRead
''' acquired.
''' </summary>
<CLSCompliant(True)> Public Interface IAMEParticular
    ''' <summary>
    ''' Function to open a file en read mode
    ''' </summary>
    ''' <param name="Archivo">name of the file</param>
    ''' <returns>true if the file was open</returns>
    ''' <remarks></remarks>
    Function OpenRead(ByVal Archivo As String) As Boolean

    ''' <summary>
    ''' General procedure to close properly AME objects
    ''' </summary>
    ''' <remarks></remarks>
    Sub Close()
End Interface
