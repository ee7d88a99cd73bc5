''' <summary>
''' Der Zusi-Ersatz aus stubs/ZusiStandIn als Kindprozess, dem ein Test Meldungen eintippt.
''' </summary>
Public NotInheritable Class ZusiErsatz
    Implements IDisposable

    Public ReadOnly Prozess As Process = Starten("ZusiStandIn.exe", "")
    Private Getippt As Integer

    Public Sub New()
        ' Die erste Zeile ist die Prozessnummer, geschrieben, sobald die Fenster da sind.
        Prozess.StandardOutput.ReadLine()
    End Sub

    ''' <summary>
    ''' Startet ein Programm aus dem Ausgabeordner der Tests mit Mono.
    ''' </summary>
    Public Shared Function Starten(exe As String, argumente As String) As Process
        Dim pfad = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe)
        Return Process.Start(New ProcessStartInfo("mono", """" & pfad & """ " & argumente) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
    End Function

    ''' <summary>
    ''' Tippt die Meldungen ein und wartet, bis die Liste sie alle zeigt.
    ''' </summary>
    Public Sub Tippen(ParamArray meldungen As String())
        For Each meldung In meldungen
            Prozess.StandardInput.WriteLine(meldung)
        Next
        Getippt += meldungen.Length
        Dim bis = Date.Now.AddSeconds(20)
        Do Until New ZusiMeldungsfenster(Prozess).GetMeldungen(True).Count = Getippt
            Assert.True(Date.Now < bis, "Der Zusi-Ersatz zeigt die Meldungen nicht.")
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' Beendet die Eingabe; der Ersatz nimmt seine Fenster weg und endet.
    ''' </summary>
    Public Sub Beenden()
        Prozess.StandardInput.Close()
        Assert.True(Prozess.WaitForExit(20000))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Prozess.HasExited Then Prozess.Kill()
    End Sub
End Class
