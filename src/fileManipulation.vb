Public NotInheritable Class fileManipulation
    ''' <summary>
    ''' Creates the folder with its parents. True when the folder exists afterwards.
    ''' </summary>
    Public Shared Function CreateDirectoryRecursive(ByVal folder As String) As Boolean
        Try
            IO.Directory.CreateDirectory(folder)
        Catch
        End Try
        Return IO.Directory.Exists(folder)
    End Function
End Class
