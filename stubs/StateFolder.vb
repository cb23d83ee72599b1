' Part of the stand-ins for Windows (WMI, the Windows Update Agent, wusa.exe): they keep the state
' of the machine that they stand for in plain text files in one folder, named by the environment
' variable STUBS_STATE_DIR, or the current folder when it is unset.
Friend Module StateFolder

    Friend Function FilePath(fileName As String) As String
        Dim folder As String = Environment.GetEnvironmentVariable("STUBS_STATE_DIR")
        If String.IsNullOrEmpty(folder) Then folder = Environment.CurrentDirectory
        Return IO.Path.Combine(folder, fileName)
    End Function

End Module
