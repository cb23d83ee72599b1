' Starts the built program under mono, as a user runs it, and returns what it printed; makes
' the stand-ins' state folders.
Module ProgramRun

    Function Run(stateFolder As String, ParamArray args As String()) As String
        Dim exe As String = New Uri(GetType(QuickFixEngineering).Assembly.CodeBase).LocalPath
        Dim info As New Diagnostics.ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args))
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.WorkingDirectory = If(stateFolder, IO.Path.GetTempPath())
        If stateFolder IsNot Nothing Then
            ' The stand-ins' state, and wusa.exe, built beside the tests, on the PATH.
            info.EnvironmentVariables("STUBS_STATE_DIR") = stateFolder
            info.EnvironmentVariables("PATH") = IO.Path.GetDirectoryName(exe) & IO.Path.PathSeparator & info.EnvironmentVariables("PATH")
        End If
        Using p As Diagnostics.Process = Diagnostics.Process.Start(info)
            p.StandardInput.WriteLine()
            p.StandardInput.Close()
            Dim output As String = p.StandardOutput.ReadToEnd() & p.StandardError.ReadToEnd()
            Assert.True(p.WaitForExit(60000), "the program did not return")
            Return output
        End Using
    End Function

    '''<summary>A new empty folder for the stand-ins' state.</summary>
    Function NewStateFolder() As String
        Return IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    End Function

End Module
