' A plain stand-in for Outlook, which can't run here (no COM): only the members that
' tenOutlookCalendar, the example and the tests call. Folders live in this process.

Public Enum OlDefaultFolders
    olFolderCalendar = 9
    olFolderTasks = 13
End Enum

Public Enum OlItemType
    olAppointmentItem = 1
    olTaskItem = 3
End Enum

Public Class Application
    Public Function GetNamespace(ByVal Type As String) As [NameSpace]
        Return New [NameSpace]
    End Function

    Public Sub Quit()
    End Sub
End Class

Public Class [NameSpace]
    ' The default folders outlive each Application, as a mailbox does.
    Private Shared ReadOnly DefaultFolders As New Dictionary(Of OlDefaultFolders, MAPIFolder)

    Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
        SyncLock DefaultFolders
            If Not DefaultFolders.ContainsKey(FolderType) Then DefaultFolders(FolderType) = New MAPIFolder(FolderType)
            Return DefaultFolders(FolderType)
        End SyncLock
    End Function
End Class

Public Class MAPIFolder
    Public ReadOnly DefaultItemType As OlItemType
    Public ReadOnly Items As New Items
    Public ReadOnly Folders As New Folders

    Friend Sub New(ByVal FolderType As OlDefaultFolders)
        DefaultItemType = If(FolderType = OlDefaultFolders.olFolderCalendar, OlItemType.olAppointmentItem, OlItemType.olTaskItem)
    End Sub
End Class

Public Class Folders
    Private ReadOnly ByName As New Dictionary(Of String, MAPIFolder)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The subfolder of that name, or Nothing where there is none.</summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As MAPIFolder
        Get
            Dim folder As MAPIFolder = Nothing
            ByName.TryGetValue(Name, folder)
            Return folder
        End Get
    End Property

    Public Function Add(ByVal Name As String, ByVal Type As OlDefaultFolders) As MAPIFolder
        ByName(Name) = New MAPIFolder(Type)
        Return ByName(Name)
    End Function
End Class

Public Class Items
    Implements IEnumerable

    Private ReadOnly List As New List(Of AppointmentItem)
    Public Property IncludeRecurrences As Boolean

    Public Function Add(ByVal Type As OlItemType) As AppointmentItem
        Dim item As New AppointmentItem
        List.Add(item)
        Return item
    End Function

    ''' <summary>Orders the items by the property named in brackets, e.g. "[Start]".</summary>
    Public Sub Sort(ByVal [Property] As String)
        Dim name As String = [Property].Trim("["c, "]"c)
        List.Sort(Function(a, b) CType(CallByName(a, name, CallType.Get), IComparable).CompareTo(CallByName(b, name, CallType.Get)))
    End Sub

    ''' <summary>
    ''' The items, in order, that meet every clause of a filter such as
    ''' "[Start] >= '3/1/08 00:00 AM' and [Start] &lt;= '3/7/08 11:59 PM'" (dates month first).
    ''' </summary>
    Public Function Restrict(ByVal Filter As String) As Items
        Dim clauses = Text.RegularExpressions.Regex.Matches(Filter, "\[(\w+)\]\s*([<>]?=|[<>])\s*'([^']*)'")
        Dim result As New Items
        For Each item In List
            Dim keep As Boolean = True
            For Each clause As Text.RegularExpressions.Match In clauses
                Dim op As String = clause.Groups(2).Value
                Dim c As Integer = CDate(CallByName(item, clause.Groups(1).Value, CallType.Get)).CompareTo(Date.Parse(clause.Groups(3).Value, Globalization.CultureInfo.InvariantCulture))
                keep = keep AndAlso (op.Contains(">") AndAlso c > 0 OrElse op.Contains("<") AndAlso c < 0 OrElse op.Contains("=") AndAlso c = 0)
            Next
            If keep Then result.List.Add(item)
        Next
        Return result
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Class AppointmentItem
    Public Property Start As Date
    Public Property [End] As Date
    Public Property Subject As String
    Public Property AllDayEvent As Boolean
End Class
