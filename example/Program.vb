Module Program
    ' Traces the reading of each file named on the command line.
    Sub Main(ByVal args As String())
        For Each fichier As String In args
            TraceApp.Ecrire(TraceLevel.Info, "Lecture de " & fichier)
            Try
                Dim texte As String = IO.File.ReadAllText(fichier)
                TraceApp.Ecrire(TraceLevel.Verbose, fichier & " : " & texte.Length & " caractères")
            Catch ex As Exception
                TraceApp.Ecrire(ex)
            End Try
        Next
    End Sub
End Module
