''' <summary>
''' Supplies the directory holding the running application's assembly as a path string.
''' </summary>
Module GlobalTemp
    Function GetThePath() As String
        Return My.Application.Info.DirectoryPath
    End Function
End Module
