' Stand-in for Windows UI Automation (UIAutomationClient), which Mono does not have. It holds only
' the members that ZusiMeldungsfenster calls. No process here can see the windows of another, so a
' program that wants to be seen writes its window tree as the file <process id>.xml into the folder
' UIAutomation under the temp folder:
'   <Fenster>
'     <Element ClassName="TFormX" Name="..." ControlType="50007"> child elements </Element>
'   </Fenster>
' The elements under the root are that process's top windows, the children of RootElement. Like the
' real thing it is live: every FindAll reads the files again, so a list found earlier shows what was
' added since, and an element whose file is gone has no children.

Public Enum TreeScope
    Children = 2
End Enum

Public Class AutomationProperty
    Friend Sub New()
    End Sub
End Class

Public Class ControlType
    Public Shared ReadOnly ListItem As New ControlType(50007)

    Public ReadOnly Property Id As Integer

    Friend Sub New(id As Integer)
        Me.Id = id
    End Sub
End Class

Public Class Condition
    Public Shared ReadOnly TrueCondition As New Condition()

    Friend Sub New()
    End Sub

    Friend Overridable Function Matches(element As AutomationElement) As Boolean
        Return True
    End Function
End Class

Public Class PropertyCondition
    Inherits Condition

    Private ReadOnly Prop As AutomationProperty
    Private ReadOnly Value As Object

    Public Sub New(prop As AutomationProperty, value As Object)
        Me.Prop = prop
        Me.Value = value
    End Sub

    Friend Overrides Function Matches(element As AutomationElement) As Boolean
        Return Object.Equals(element.GetCurrentPropertyValue(Prop), Value)
    End Function
End Class

Public Class AutomationElementCollection
    Implements IEnumerable

    Private ReadOnly Items As List(Of AutomationElement)

    Friend Sub New(items As List(Of AutomationElement))
        Me.Items = items
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Sub CopyTo(array As AutomationElement(), index As Integer)
        Items.CopyTo(array, index)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Items.GetEnumerator()
    End Function
End Class

Public Class AutomationElement
    Public Shared ReadOnly ProcessIdProperty As New AutomationProperty()
    Public Shared ReadOnly NameProperty As New AutomationProperty()
    Public Shared ReadOnly ControlTypeProperty As New AutomationProperty()

    Private Shared ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "UIAutomation")

    ' The file that holds the element (Nothing for the root), the child indices that lead to it from
    ' the file's root, and its XML as it was when it was found.
    Private ReadOnly File As String
    Private ReadOnly Path As Integer()
    Private ReadOnly Data As XElement

    Private Sub New(file As String, path As Integer(), data As XElement)
        Me.File = file
        Me.Path = path
        Me.Data = data
    End Sub

    Public Shared ReadOnly Property RootElement As AutomationElement
        Get
            Return New AutomationElement(Nothing, {}, <Desktop/>)
        End Get
    End Property

    Public ReadOnly Property Current As AutomationElementInformation
        Get
            Return New AutomationElementInformation(If(Data.@ClassName, ""))
        End Get
    End Property

    Public Function GetCurrentPropertyValue(prop As AutomationProperty) As Object
        If prop Is ProcessIdProperty Then Return CInt(IO.Path.GetFileNameWithoutExtension(File))
        If prop Is ControlTypeProperty Then Return New ControlType(CInt(If(Data.@ControlType, "0")))
        Return If(Data.@Name, "")
    End Function

    Public Function FindAll(scope As TreeScope, condition As Condition) As AutomationElementCollection
        Return New AutomationElementCollection(Children().Where(AddressOf condition.Matches).ToList())
    End Function

    Private Function Children() As List(Of AutomationElement)
        Dim result As New List(Of AutomationElement)
        If File Is Nothing Then
            If IO.Directory.Exists(Folder) Then
                For Each processFile In IO.Directory.GetFiles(Folder, "*.xml")
                    result.AddRange(New AutomationElement(processFile, {}, Nothing).Children())
                Next
            End If
            Return result
        End If
        Dim node As XElement
        Try
            node = XDocument.Load(File).Root
        Catch ex As IO.FileNotFoundException
            Return result
        End Try
        For Each index In Path
            node = node.<Element>.ElementAtOrDefault(index)
            If node Is Nothing Then Return result
        Next
        For Each child In node.<Element>
            result.Add(New AutomationElement(File, Path.Concat({result.Count}).ToArray(), child))
        Next
        Return result
    End Function

    Public Structure AutomationElementInformation
        Public ReadOnly Property ClassName As String

        Friend Sub New(className As String)
            Me.ClassName = className
        End Sub
    End Structure
End Class
