''' <summary>
''' Runs the built program with command-line arguments and checks its output: --version alone prints
''' the version banner, and any other arguments print only the usage line; both end with the prompt
''' to press Enter.
''' </summary>
Public Class CommandLineTests

    <Fact>
    Sub VersionPrintsTheVersionAndWaitsForEnter()
        Dim output As String = ProgramRun.Run(Nothing, "--version")
        Assert.Contains("CorrectionMajWinKB3102429 : version 1.02 du 15/12/2015", output)
        Assert.EndsWith("Pressez Entree ou fermez cette fenetre." & vbCrLf & vbLf, output)
        Assert.DoesNotContain("parametres", output)
    End Sub

    <Theory>
    <InlineData("foo")>
    <InlineData("--version x")>
    Sub OtherArgumentsPrintTheUsageOnly(arguments As String)
        ' The string goes into the command line as it stands, so "--version x" reaches the program
        ' as two arguments and still counts as a wrong call.
        Dim output As String = ProgramRun.Run(Nothing, arguments)
        Assert.Contains("CorrectionMajWinKB3102429 : parametres --version, ou aucun", output)
        Assert.DoesNotContain("version 1.02", output)
        Assert.DoesNotContain("PROCEDURE", output)
        Assert.Contains("Pressez Entree ou fermez cette fenetre.", output)
    End Sub

End Class
