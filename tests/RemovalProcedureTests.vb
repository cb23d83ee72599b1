' The program run with no argument, on a machine that the stand-ins hold.
Public Class RemovalProcedureTests

    <Fact>
    Sub UninstallsAndHidesThenFindsNothingLeft()
        Dim folder As String = ProgramRun.NewStateFolder()
        Dim hotfixes As String = IO.Path.Combine(folder, "Win32_QuickFixEngineering.txt")
        Dim updates As String = IO.Path.Combine(folder, "WindowsUpdate.txt")
        IO.File.WriteAllLines(hotfixes, {"HotFixID=KB3102429" & vbTab & "ServicePackInEffect=SP0", "HotFixID=KB2999226" & vbTab & "ServicePackInEffect=SP0"})
        IO.File.WriteAllLines(updates, {"Update (KB3102429)" & vbTab & "False", "Update (KB31024290)" & vbTab & "False", "Other update (KB3102429)"})

        Dim first As String = ProgramRun.Run(folder)
        Assert.Contains("La maj KB3102429 est installee ... tentative de desinstallation.", first)
        Assert.Contains("La maj KB3102429 est normalement desinstallee.", first)
        Assert.Contains("La maj KB3102429 etait en attente d'installation, elle ne l'est plus.", first)
        Assert.Contains("Vous devez maintenant redemarrer l'ordinateur.", first)
        ' Only the KB3102429 line leaves the hotfix state; the other hotfix keeps its line
        ' exactly.
        Assert.Equal({"HotFixID=KB2999226" & vbTab & "ServicePackInEffect=SP0"}, IO.File.ReadAllLines(hotfixes))
        ' Both KB3102429 updates are rewritten with True, the third gaining a field it lacked,
        ' while the KB31024290 line stays False.
        Assert.Equal({"Update (KB3102429)" & vbTab & "True", "Update (KB31024290)" & vbTab & "False", "Other update (KB3102429)" & vbTab & "True"}, IO.File.ReadAllLines(updates))

        ' A second run over the same folder must find nothing left to do and ask for no restart.
        Dim second As String = ProgramRun.Run(folder)
        Assert.Contains("La maj KB3102429 n'est pas installee.", second)
        Assert.Contains("La maj KB3102429 n'est pas en attente d'installation.", second)
        Assert.Contains("--- LA PROCEDURE EST TERMINEE. ---", second)
        Assert.DoesNotContain("redemarrer", second)
    End Sub

End Class
