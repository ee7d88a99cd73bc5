' Uses UI Automation to find a process's top-level windows by class name, locate the element named
' "Meldungen" inside the main window, and read its list items as strings. The constructor stores
' the process and calls RefindFenster, which sets Meldungsfenster through RefindMeldungsfenster.
' IsAlive and GetMeldungen both read Meldungsfenster. GetMeldungen keeps the first entry it
' returned in stopBufferEntry, so the next non-"all" call returns only the entries before that
' one.
Imports System.Windows.Automation

''' <summary>
''' Schnittstelle zu Zusi auf Fensterebene.
''' </summary>
Public Class ZusiMeldungsfenster

    Private Process_ As Process
    Private Meldungsfenster As AutomationElement

    Public ReadOnly Property Process() As Process
        Get
            Return Me.Process_
        End Get
    End Property


    ''' <summary>
    ''' Holds the first entry returned by the last GetMeldungen call that returned anything. It
    ''' stays at its initial value until then.
    ''' </summary>
    Dim stopBufferEntry As String = ""

    ''' <summary>
    ''' Initialisiert die Schnittstelle und sucht die Fenster des Prozesses.
    ''' </summary>
    ''' <param name="prc"> das Prozess Objekt </param>
    ''' <remarks></remarks>
    Sub New(ByVal prc As Process)
        Me.Process_ = prc
        Me.RefindFenster(True, True)
    End Sub

    Public Sub RefindFenster(ByVal meldungsfenster As Boolean, ByVal fehlersuche As Boolean)
        Dim rootXP As AutomationElement = AutomationElement.RootElement
        ' Searches only the direct children of the desktop root that belong to this process's id.
        ' Nested windows are not found here.
        Dim prcXPs As AutomationElementCollection = rootXP.FindAll(TreeScope.Children, New PropertyCondition(AutomationElement.ProcessIdProperty, Process.Id))
        Dim prcXP_Array(prcXPs.Count - 1) As AutomationElement
        prcXPs.CopyTo(prcXP_Array, 0)

        ' Fehlersuchefenster finden
        ' Hauptfenster finden

        Dim Fehlersuchefenster As AutomationElement = Nothing
        Dim Hauptfenster As AutomationElement = Nothing
        Dim singleFensterXP As AutomationElement
        ' If several windows share a class name, the last one in the collection wins.
        For Each singleFensterXP In prcXP_Array
            If singleFensterXP.Current.ClassName = "TFormFehlersuche" Then
                Fehlersuchefenster = singleFensterXP
            End If
            If singleFensterXP.Current.ClassName = "TFormSimHauptfenster" Then
                Hauptfenster = singleFensterXP
            End If
        Next

        ' Meldungsfenster im Hauptfenster finden

        If Not Hauptfenster Is Nothing Then
            Me.RefindMeldungsfenster(Hauptfenster)
        End If

        If Not Fehlersuchefenster Is Nothing Then
            Me.RefindFehlersuche(Fehlersuchefenster)
        End If

    End Sub

    Private Sub RefindFehlersuche(ByVal fehlersuchefenster As AutomationElement)

    End Sub

    Private Sub RefindMeldungsfenster(ByVal hauptfenster As AutomationElement)
        ' Tabcontrol in der zweiten Ebene finden

        Dim hauptfensterXPs As AutomationElementCollection = hauptfenster.FindAll(TreeScope.Children, Condition.TrueCondition)
        Dim meldungenTC As AutomationElementCollection = Nothing
        Dim kindXP As AutomationElement
        ' Searches the grandchildren of the main window and stops at the first child that has any
        ' element named "Meldungen". If no child matches, meldungenTC keeps the last child's empty
        ' result.
        For Each kindXP In hauptfensterXPs
            meldungenTC = kindXP.FindAll(TreeScope.Children, New PropertyCondition(AutomationElement.NameProperty, "Meldungen"))
            If meldungenTC.Count > 0 Then Exit For
        Next

        ' in der nächsten Ebene, darf nur einmal zutreffen
        If meldungenTC Is Nothing Then
        Else
            ' VB sizes arrays by upper bound, so a count of 0 gives an empty array rather than an
            ' error.
            Dim meldungenTC_Array(meldungenTC.Count - 1) As AutomationElement
            meldungenTC.CopyTo(meldungenTC_Array, 0)


            If meldungenTC_Array.Length = 0 Then Me.Meldungsfenster = Nothing
            If meldungenTC_Array.Length = 1 Then Me.Meldungsfenster = meldungenTC_Array(0)
            ' With more than one match, the element found earlier is kept.
            If meldungenTC_Array.Length > 1 Then Me.Meldungsfenster = Me.Meldungsfenster
        End If
    End Sub

    Public ReadOnly Property IsAlive()
        Get
            If Me.Meldungsfenster Is Nothing Then Return False
            ' Reports true only while the found element still has at least one child, which is the
            ' tab that GetMeldungen reads.
            Dim tabXPs As AutomationElementCollection = Me.Meldungsfenster.FindAll(TreeScope.Children, Condition.TrueCondition)
            Dim tabXP_Array(tabXPs.Count - 1) As AutomationElement
            tabXPs.CopyTo(tabXP_Array, 0)
            Return tabXP_Array.Length > 0
        End Get
    End Property

    Public Function GetMeldungen(ByVal all As Boolean) As List(Of String)

        ' Needs Meldungsfenster to be set and to have a child. Check IsAlive first, or
        ' tabXP_Array(0) fails.
        Dim tabXPs As AutomationElementCollection = Me.Meldungsfenster.FindAll(TreeScope.Children, Condition.TrueCondition)
        Dim tabXP_Array(tabXPs.Count - 1) As AutomationElement
        tabXPs.CopyTo(tabXP_Array, 0)

        Dim listeXPs As AutomationElementCollection = tabXP_Array(0).FindAll(TreeScope.Children, Condition.TrueCondition)
        Dim listeXP_Array(listeXPs.Count - 1) As AutomationElement
        listeXPs.CopyTo(listeXP_Array, 0)


        Dim LstString As New List(Of String)
        Dim ae As AutomationElement
        Dim meldungsStr As String
        Dim aeControlType As ControlType
        For Each ae In listeXP_Array
            aeControlType = ae.GetCurrentPropertyValue(AutomationElement.ControlTypeProperty)
            ' Only list items count as messages.
            If aeControlType.Id = ControlType.ListItem.Id Then
                meldungsStr = CStr(ae.GetCurrentPropertyValue(AutomationElement.NameProperty))

                ' Abbruch wenn es schon als Delta vorhanden war.
                If Not all Then
                    ' Example: the buffer holds "B" and the list reads "C","B","A". The loop stops
                    ' at "B" and returns only "C", which then becomes the new buffer.
                    If Not stopBufferEntry = "" And stopBufferEntry = meldungsStr Then Exit For
                End If

                LstString.Add(meldungsStr)
            End If
        Next
        ' Writes the count as four digits followed by three spaces, so 7 gives "0007   ".
        Console.Write(LstString.Count.ToString("0000"))
        Console.Write("   ")
        ' An empty result leaves the buffer unchanged, so the next delta still stops at the same
        ' entry.
        If LstString.Count > 0 Then stopBufferEntry = LstString(0)
        Return LstString
    End Function

End Class
