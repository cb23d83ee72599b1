' Stand-in for Windows' wusa.exe, which does not exist off Windows. It knows only the form that
' the program runs: wusa.exe [/quiet] [/norestart] /uninstall /kb:N removes hotfix KBN from the
' WMI stand-in's state, through the WMI stand-in's own code, and exits 0; a hotfix that is not
' installed leaves it as it is. /quiet and /norestart change nothing here.
Module Wusa

    Function Main(args As String()) As Integer
        Dim kb As String = args.Where(Function(a) a.StartsWith("/kb:", StringComparison.OrdinalIgnoreCase)).Select(Function(a) a.Substring(4)).FirstOrDefault()
        If kb Is Nothing OrElse Not args.Contains("/uninstall", StringComparer.OrdinalIgnoreCase) Then
            Console.Error.WriteLine("wusa stand-in: only /uninstall /kb:N is known")
            Return 1
        End If
        Dim query As New Management.SelectQuery("Win32_QuickFixEngineering", "HotFixID = 'KB" & kb & "'", Nothing)
        Dim installed As Management.ManagementObjectCollection = New Management.ManagementObjectSearcher(New Management.ManagementScope(), query).Get()
        Dim items As Management.ManagementObjectCollection.ManagementObjectEnumerator = installed.GetEnumerator()
        While items.MoveNext()
            DirectCast(items.Current, Management.ManagementObject).Delete()
        End While
        Return 0
    End Function

End Module
