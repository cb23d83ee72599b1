' Removes and hides one Windows update, the one whose ID is in cFixIdPb. Main reads the arguments
' and runs the procedure only when none are given. The procedure checks the installed hotfix list
' through WMI and uninstalls the update with wusa if it is found. It then runs a Windows Update
' search and hides each result whose title holds the ID in parentheses. Whether the update was
' installed at the start decides if the closing message asks for a restart, and every path ends by
' waiting for Enter.
Imports System.Management

Module Module1

    Const cFixIdPb As String = "KB3102429"

    Sub Main(args As String())
        Dim SiParamVersion As Boolean = False
        Dim SiInvite_D_E_M As Boolean = False

        ' A lone --version prints the version and counts as valid input; any other single
        ' argument, or several arguments, falls through to the usage line.
        If args.Length = 1 AndAlso args(0) = "--version" Then
            Console.WriteLine("CorrectionMajWinKB3102429 : version 1.02 du 15/12/2015")
            SiParamVersion = True
        End If

        ' With no arguments the procedure runs, and SiParamVersion is also set so the usage line
        ' is skipped.
        If args.Length = 0 Then
            SiInvite_D_E_M = True
            SiParamVersion = True
        End If

        If (SiParamVersion = False) Then
            Console.WriteLine("CorrectionMajWinKB3102429 : parametres --version, ou aucun")
        End If

        If (SiInvite_D_E_M = True) Then
            ProcedureDesinstallationEtMasquage_KB3102429()
        End If

        LogMsgLine("")
        LogMsgLine("Pressez Entree ou fermez cette fenetre.")
        Console.ReadLine()

    End Sub

    ''' <summary>
    ''' WriteLine already ends the line, so the added CrLf leaves a blank line after each message.
    ''' </summary>
    Private Sub LogMsgLine(ByVal Msg As String)
        Console.WriteLine(Msg + ControlChars.CrLf)
    End Sub


    Private Sub ProcedureDesinstallationEtMasquage_KB3102429()
        Dim SiInstallee As Boolean
        Dim SiEnAttente As Boolean
        Dim KbName As String = cFixIdPb


        LogMsgLine("--- DEBUT DE LA PROCEDURE. ---")

        ' désinstallation éventuelle de la maj
        SiInstallee = Module1.EstMajInstallee(cFixIdPb)

        If (SiInstallee) Then
            LogMsgLine("La maj " + KbName + " est installee ... tentative de desinstallation.")

            Dim DoneOk As Boolean

            DoneOk = DesinstallerMaj(KbName)

            If (DoneOk) Then
                LogMsgLine("La maj " + KbName + " est normalement desinstallee.")
            Else
                LogMsgLine("La maj " + KbName + " n'a pas pu etre desinstallee.")
            End If
        Else
            LogMsgLine("La maj " + KbName + " n'est pas installee.")
        End If

        LogMsgLine("Recherche des mises a jour ... (cette operation peut durer environ 5 min)")
        ' Passing True hides the matching updates, so this one search both reports them and masks
        ' them.
        SiEnAttente = Module1.EstMajEnAttente(KbName, True)

        If (SiEnAttente) Then
            LogMsgLine("La maj " + KbName + " etait en attente d'installation, elle ne l'est plus.")
        Else
            LogMsgLine("La maj " + KbName + " n'est pas en attente d'installation.")
        End If

        ' The restart notice depends only on the update being installed at the start, so it also
        ' appears when the uninstall failed.
        If (SiInstallee = True) Then
            LogMsgLine("---------------------------------------------------------")
            LogMsgLine("--- LA PROCEDURE EST TERMINEE.                        ---")
            LogMsgLine("---    Vous devez maintenant redemarrer l'ordinateur. ---")
            LogMsgLine("---------------------------------------------------------")
        Else
            LogMsgLine("----------------------------------")
            LogMsgLine("--- LA PROCEDURE EST TERMINEE. ---")
            LogMsgLine("--- ------------------------------")
        End If

    End Sub


    Public Function EstMajInstallee(ByVal KbName As String) As Boolean

        ' HotFixID must equal the ID exactly, and the loop stops at the first match; an empty
        ' hotfix list gives False.
        For Each q As ROOT.CIMV2.Win32.QuickFixEngineering In ROOT.CIMV2.Win32.QuickFixEngineering.GetInstances
            If q.HotFixID = KbName Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function EstMajEnAttente(ByVal KbName As String, Optional ByVal SiPendingMasquer As Boolean = False) As Boolean

        Dim objSession As Object
        Dim objSearcher As Object
        Dim objResults As Object
        Dim cnt As Integer
        Dim objItem As Object

        Dim tStr As String

        objSession = CreateObject("Microsoft.Update.Session")
        objSearcher = objSession.CreateUpdateSearcher()
        ' The search is passed an empty criteria string, and the collection it returns is what the
        ' loop scans; as the earlier message warns, it can take minutes.
        objResults = objSearcher.Search("")

        EstMajEnAttente = False

        ' The loop does not stop at a match, so every update whose title contains the ID in
        ' parentheses, such as "(KB3102429)", is hidden when SiPendingMasquer is set. A title with
        ' the bare ID and no parentheses does not match.
        For cnt = 0 To objResults.Updates.Count - 1
            objItem = objResults.Updates.Item(cnt)
            tStr = objItem.Title
            If tStr.Contains("(" & KbName & ")") Then
                EstMajEnAttente = True
                If SiPendingMasquer Then
                    objItem.IsHidden = True
                End If
            End If
        Next

        Return EstMajEnAttente
    End Function

    Public Function DesinstallerMaj(ByVal KbName As String) As Boolean
        Dim WusaArgStr As String
        Dim KbNumStr As String
        ' Mid counts from 1, so for "KB3102429" (9 characters) it takes 7 characters starting at
        ' position 3, giving "3102429"; only the digits go after /kb:.
        KbNumStr = Mid(KbName, 3, KbName.Length - 2)

        WusaArgStr = "/quiet /norestart /uninstall /kb:" & KbNumStr

        ' Waiting for wusa to exit lets the search below see the state after the uninstall;
        ' /norestart leaves the restart to the final message. wusa exits with 0, or with 3010
        ' when a restart is needed, once the update is removed; any other code is a failure.
        Dim Wusa As Process = Process.Start(New ProcessStartInfo("wusa.exe", WusaArgStr) With {.UseShellExecute = False})
        Wusa.WaitForExit()

        Return (Wusa.ExitCode = 0 OrElse Wusa.ExitCode = 3010)

    End Function

End Module
