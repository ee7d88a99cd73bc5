' Stand-in for the Zusi 3 simulator, a Windows program that cannot run here. It shows the windows
' that the window test reads, written as the window tree that the UI Automation stand-in reads
' (UIAutomation/<process id>.xml under the temp folder): a main window whose page control holds the
' tab "Meldungen" with the message list, newest first, and the debugging window. It prints its process
' id, then adds each line of standard input as a new message at the top of the list. When input ends,
' it removes its windows and exits.
Module ZusiStandIn

    Sub Main()
        Dim ordner = IO.Path.Combine(IO.Path.GetTempPath(), "UIAutomation")
        Dim datei = IO.Path.Combine(ordner, Process.GetCurrentProcess().Id & ".xml")
        Dim fenster = <Fenster>
                          <Element ClassName="TFormSimHauptfenster" Name="Zusi 3">
                              <Element ClassName="TPageControl">
                                  <Element ClassName="TTabSheet" Name="Meldungen">
                                      <Element ClassName="TListBox"/>
                                  </Element>
                              </Element>
                          </Element>
                          <Element ClassName="TFormFehlersuche" Name="Fehlersuche"/>
                      </Fenster>
        Dim liste = fenster...<Element>.Single(Function(e) e.@ClassName = "TListBox")
        IO.Directory.CreateDirectory(ordner)
        Schreiben(fenster, datei)
        Console.WriteLine(Process.GetCurrentProcess().Id)
        Dim meldung = Console.ReadLine()
        Do Until meldung Is Nothing
            liste.AddFirst(<Element ClassName="TListItem" ControlType="50007" Name=<%= meldung %>/>)
            Schreiben(fenster, datei)
            meldung = Console.ReadLine()
        Loop
        IO.File.Delete(datei)
    End Sub

    ' Writes beside the file and then swaps it in, so that a reader never sees half a file.
    Private Sub Schreiben(fenster As XElement, datei As String)
        fenster.Save(datei & ".tmp")
        If IO.File.Exists(datei) Then
            IO.File.Replace(datei & ".tmp", datei, Nothing)
        Else
            IO.File.Move(datei & ".tmp", datei)
        End If
    End Sub

End Module
