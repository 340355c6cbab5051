''' <summary>
''' Checks the trace that TraceApp.Ecrire writes by reading back today's file under the common
''' application data folder after each call. Each test tags its text with a fresh GUID, so its
''' assertions match only its own lines even if the file already holds earlier output. Info and
''' Error messages are expected to appear and Verbose ones not. Exception reports are checked for
''' their header, message, target site, stack trace and inner exception lines.
''' </summary>
Public Class TraceAppTests
    ' In the test host My.Application.Info names the library itself.
    Private Shared Function LireTrace() As String
        ' The file name comes from the date at read time, so it must match the day on which the
        ' lines were written.
        Dim chemin As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
            "SyvivexMyTrace", "SyvivexMyTrace", "Trace", DateTime.Now.ToString("yyyy-MM-dd") & ".txt")
        ' FileShare.ReadWrite keeps the open from failing while another handle still has the file
        ' open for writing.
        Using flux As New IO.FileStream(chemin, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite),
              lecteur As New IO.StreamReader(flux)
            Return lecteur.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub Ecrire_Message_PasseSelonLeNiveauDuSwitch()
        Dim id As String = Guid.NewGuid().ToString()
        TraceApp.Ecrire(TraceLevel.Info, "info " & id)
        TraceApp.Ecrire(TraceLevel.Error, "erreur " & id)
        TraceApp.Ecrire(TraceLevel.Verbose, "detail " & id)

        Dim texte As String = LireTrace()
        ' Each line is expected as a millisecond timestamp, a tab, then the message.
        Assert.Matches("(?m)^\d\d:\d\d:\d\d\.\d{3}\tinfo " & id & "\r?$", texte)
        Assert.Matches("(?m)^\d\d:\d\d:\d\d\.\d{3}\terreur " & id & "\r?$", texte)
        Assert.DoesNotContain("detail " & id, texte)
    End Sub

    <Fact>
    Public Sub Ecrire_ExceptionLevee_EcritLeRapportEtLInterne()
        Dim id As String = Guid.NewGuid().ToString()
        Try
            Try
                ' Throwing both exceptions gives them a TargetSite and stack trace, which the
                ' never-thrown exceptions in the next test lack.
                Throw New ArgumentException("interne " & id)
            Catch interne As Exception
                Throw New InvalidOperationException("externe " & id, interne)
            End Try
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Dim texte As String = LireTrace()
        Dim debut As Integer = texte.IndexOf("Message : externe " & id)
        ' A positive index also requires some header text before the report.
        Assert.True(debut > 0)
        ' The text before the report must end with a tab, an exception header with a three-part
        ' version number, and the Source line.
        Assert.Matches("\tException SyvivexMyTrace v\d+\.\d+\.\d+\r?\nSource : SyvivexMyTrace.Tests\r?\n$", texte.Substring(0, debut))
        Dim rapport As String = texte.Substring(debut)
        Assert.Matches("^Message : externe " & id & "\r?\nTargetSite : .*Ecrire_ExceptionLevee_EcritLeRapportEtLInterne.*\r?\nStack Trace : .*TraceAppTests", rapport)
        Assert.Matches("Inner Source : SyvivexMyTrace.Tests\r?\nInner Message : interne " & id & "\r?\nInner TargetSite : .+\r?\nInner Stack Trace : .*TraceAppTests", rapport)
    End Sub

    <Fact>
    Public Sub Ecrire_ExceptionJamaisLevee_SansTargetSiteNiInterne()
        Dim id As String = Guid.NewGuid().ToString()
        TraceApp.Ecrire(TraceLevel.Warning, New Exception("avertissement " & id))
        ' A Verbose exception is expected to be dropped, just as a Verbose message is.
        TraceApp.Ecrire(TraceLevel.Verbose, New Exception("detail " & id))

        Dim texte As String = LireTrace()
        ' The report ends right after its empty Stack Trace line.
        Assert.Contains("Message : avertissement " & id & vbNewLine & "Stack Trace : " & vbNewLine & Environment.NewLine, texte)
        Assert.DoesNotContain("detail " & id, texte)
    End Sub
End Class
