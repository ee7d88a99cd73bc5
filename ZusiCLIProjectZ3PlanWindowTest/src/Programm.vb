''' <summary>
''' Start des Fenstertests: hängt sich an den Zusi-Prozess, dessen Nummer das erste Argument ist, und
''' gibt dessen Meldungen aus, bis er endet.
''' </summary>
Module Programm

    Sub Main(ByVal args As String())
        Dim zusi As Process = Process.GetProcessById(CInt(args(0)))
        Dim fenster As New ZusiMeldungsfenster(zusi)
        Do Until zusi.HasExited
            If Not fenster.IsAlive Then
                fenster.RefindFenster(True, True)
            Else
                Console.WriteLine(String.Join(Environment.NewLine, fenster.GetMeldungen(False)))
            End If
            Threading.Thread.Sleep(1000)
        Loop
    End Sub

End Module
