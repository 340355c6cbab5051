' Writes timestamped lines to a per-day text file under the common application data folder,
' filtered by a TraceSwitch. The shared constructor sets up the switch and file listener once,
' before any Ecrire call. The exception overloads build a text block from the exception and its
' first inner exception, then pass it to the string overload, which does the level check and the
' write.
Imports System.IO
Imports System.Text

Public Class TraceApp
    '<-- Variables Privees -->
    Private Shared _MonTraceSwitch As TraceSwitch
    Private Shared _MonListener As TextWriterTraceListener

    Shared Sub New()
        Try
            _MonTraceSwitch = New TraceSwitch("mySwitch", "")
            'si vous ne souhaitez pas générer de trace commentez 
            'la ligne ci-dessous
            Dim chemin As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                "\" & My.Application.Info.CompanyName & "\" & My.Application.Info.AssemblyName & "\Trace"
            If Not Directory.Exists(chemin) Then
                Directory.CreateDirectory(chemin)
            End If

            ' The file name uses the date at startup, so a process running past midnight keeps
            ' writing to the first day's file.
            _MonListener = New TextWriterTraceListener(chemin & "\" & _
                DateTime.Now.ToString("yyyy-MM-dd") & ".txt")
            Trace.Listeners().Add(_MonListener)
            ' Each line is flushed at once, so the file is complete even if the process stops
            ' abruptly.
            Trace.AutoFlush = True
        Catch ex As Exception
            Trace.WriteLine("Message : " & ex.Message & vbNewLine & "Pile : " & ex.StackTrace)
        End Try
    End Sub

    Public Shared Sub Ecrire(ByVal TypeMessage As TraceLevel, ByVal Message As String)
        ' TraceLevel runs Off=0 to Verbose=4; a switch at Warning (2) passes Error (1) and Warning
        ' but drops Info (3).
        If _MonTraceSwitch.Level >= TypeMessage Then
            Trace.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & ControlChars.Tab & Message)
        End If
    End Sub

    ''' <summary>
    ''' Trace des messages d'erreur de niveau Error
    ''' </summary>
    Public Shared Sub Ecrire(ByVal ex As Exception)
        Ecrire(TraceLevel.Error, ex)
    End Sub

    Public Shared Sub Ecrire(ByVal TypeMessage As TraceLevel, ByVal ex As Exception)
        Dim MessageTrace As New StringBuilder
        MessageTrace.Append("Exception " & My.Application.Info.AssemblyName & " v" & My.Application.Info.Version.ToString(3) & vbNewLine & "Source : " & ex.Source & vbNewLine & "Message : " & ex.Message & vbNewLine)
        ' TargetSite can be Nothing, for example when the exception was created but never thrown.
        If ex.TargetSite IsNot Nothing Then
            MessageTrace.Append("TargetSite : " & ex.TargetSite.ToString & vbNewLine)
        End If
        MessageTrace.Append("Stack Trace : " & ex.StackTrace & vbNewLine)

        ' Only one inner level is written; deeper inner exceptions are left out.
        If ex.InnerException IsNot Nothing Then
            MessageTrace.Append("Inner Source : " & ex.InnerException.Source & vbNewLine & "Inner Message : " & ex.InnerException.Message & vbNewLine)
            If ex.InnerException.TargetSite IsNot Nothing Then
                MessageTrace.Append("Inner TargetSite : " & ex.InnerException.TargetSite.ToString & vbNewLine)
            End If
            MessageTrace.Append("Inner Stack Trace : " & ex.InnerException.StackTrace & vbNewLine)

        End If
        Ecrire(TypeMessage, MessageTrace.ToString)
    End Sub

End Class
