''' <summary>
''' Alle Fälle in einer Klasse, da sie die Konsole teilen und so nacheinander laufen.
''' </summary>
Public Class ZusiMeldungsfensterTests

    <Fact>
    Public Sub Attaches_to_the_Meldungen_tab_while_the_main_window_is_there()
        Using zusi As New ZusiErsatz()
            Dim fenster As New ZusiMeldungsfenster(zusi.Prozess)
            Assert.True(fenster.IsAlive)
            ' Refinding while the main window is up picks the same single "Meldungen" tab again,
            ' so IsAlive stays true.
            fenster.RefindFenster(True, True)
            Assert.True(fenster.IsAlive)
            zusi.Beenden()
            ' After Beenden the windows are gone, so the held element has no children and IsAlive
            ' turns false with no refind.
            Assert.False(fenster.IsAlive)
        End Using
    End Sub

    <Fact>
    Public Sub Is_not_alive_for_a_process_without_Zusi_windows()
        ' Ein Zusi läuft, doch unter einer anderen Prozessnummer.
        Using zusi As New ZusiErsatz()
            ' The test process has no main window, so Meldungsfenster stays Nothing and IsAlive
            ' returns false at its first check.
            Assert.False(New ZusiMeldungsfenster(Process.GetCurrentProcess()).IsAlive)
        End Using
    End Sub

    <Fact>
    Public Sub GetMeldungen_all_returns_every_message_newest_first_and_writes_the_count()
        Using zusi As New ZusiErsatz()
            zusi.Tippen("eins", "zwei", "drei")
            Dim fenster As New ZusiMeldungsfenster(zusi.Prozess)
            ' GetMeldungen writes the padded count and three spaces to the console, so output is
            ' caught here and restored in Finally.
            Dim konsole = Console.Out
            Dim ausgabe As New IO.StringWriter()
            Console.SetOut(ausgabe)
            Try
                Assert.Equal({"drei", "zwei", "eins"}, fenster.GetMeldungen(True))
            Finally
                Console.SetOut(konsole)
            End Try
            Assert.Equal("0003   ", ausgabe.ToString())
            ' A full read ignores the marker but sets it to "drei", so the delta read that follows
            ' stops at once and returns nothing.
            Assert.Equal({"drei", "zwei", "eins"}, fenster.GetMeldungen(True))
            Assert.Empty(fenster.GetMeldungen(False))
        End Using
    End Sub

    <Fact>
    Public Sub GetMeldungen_new_returns_what_came_since_the_last_read()
        Using zusi As New ZusiErsatz()
            Dim fenster As New ZusiMeldungsfenster(zusi.Prozess)
            ' An empty list leaves the marker empty, so the next delta read returns everything.
            Assert.Empty(fenster.GetMeldungen(False))
            zusi.Tippen("eins", "zwei")
            Assert.Equal({"zwei", "eins"}, fenster.GetMeldungen(False))
            zusi.Tippen("drei", "vier")
            ' The marker "zwei" ends this read after "vier" and "drei".
            Assert.Equal({"vier", "drei"}, fenster.GetMeldungen(False))
            Assert.Empty(fenster.GetMeldungen(False))
            zusi.Tippen("fuenf")
            Assert.Equal({"fuenf"}, fenster.GetMeldungen(False))
        End Using
    End Sub

    <Fact>
    Public Sub Program_prints_the_messages_of_a_running_Zusi_until_it_ends()
        Using zusi As New ZusiErsatz()
            Dim exe = IO.Path.GetFileName(GetType(ZusiMeldungsfenster).Assembly.Location)
            Dim programm = ZusiErsatz.Starten(exe, zusi.Prozess.Id.ToString())
            Try
                zusi.Tippen("Zug 4711 steht")
                Dim zeile As String
                Do
                    Dim lesen = programm.StandardOutput.ReadLineAsync()
                    Assert.True(lesen.Wait(20000))
                    zeile = lesen.Result
                Loop Until zeile Is Nothing OrElse zeile.Contains("4711")
                ' The count and the message share a line because GetMeldungen writes "0001   "
                ' with no newline and Main's WriteLine adds the message.
                Assert.Equal("0001   Zug 4711 steht", zeile)
                zusi.Beenden()
                ' Main loops until Zusi has exited, so ending Zusi ends the program.
                Assert.True(programm.WaitForExit(20000))
            Finally
                If Not programm.HasExited Then programm.Kill()
            End Try
        End Using
    End Sub

End Class
