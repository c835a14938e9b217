Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports Microsoft.Office.Interop
Imports tenOutlookClasses
Imports tenRemoteInterfaces
Imports Xunit

''' <summary>
''' Every test shares this default calendar, since NameSpace keeps default folders in a Shared
''' dictionary. Appointments added by one test stay visible to the others in the same process.
''' </summary>
Public Class AppointmentsTests
    Private Shared ReadOnly Calendar As Outlook.MAPIFolder = New Outlook.Application().GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)

    ''' <summary>
    ''' End is always Start plus one hour, even for all-day items. The item is returned so expected
    ''' rows can be built from its own Start and End.
    ''' </summary>
    Private Shared Function AddAppointment(ByVal Folder As Outlook.MAPIFolder, ByVal Start As Date, ByVal Subject As String, Optional ByVal AllDay As Boolean = False) As Outlook.AppointmentItem
        Dim item As Outlook.AppointmentItem = Folder.Items.Add(Outlook.OlItemType.olAppointmentItem)
        item.Start = Start
        item.End = Start.AddHours(1)
        item.Subject = Subject
        item.AllDayEvent = AllDay
        Return item
    End Function

    <Fact>
    Public Sub ClientGetsTheAppointmentsInTheRangeInOrder()
        ' These items sit on both sides of the range and are added out of order, so the result
        ' checks both the bounds and the ordering by Start.
        Dim last = AddAppointment(Calendar, #3/7/2008 11:59 PM#, "Last minute")
        AddAppointment(Calendar, #3/8/2008#, "Too late")
        Dim allDay = AddAppointment(Calendar, #3/4/2008#, "Holiday", True)
        AddAppointment(Calendar, #2/29/2008 11:59 PM#, "Too early")
        Dim noSubject = AddAppointment(Calendar, #3/1/2008#, Nothing)

        ' Port 0 lets the system choose a free port, which is read back from the channel URL
        ' below. That avoids a clash with the fixed port 8085.
        Dim channel As New TcpChannel(0)
        ChannelServices.RegisterChannel(channel, False)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(tenOutlookCalendar), "tenOutlookCalendar", WellKnownObjectMode.SingleCall)
        Dim port As Integer = New Uri(channel.GetUrlsForUri("tenOutlookCalendar")(0)).Port
        Dim client = CType(Activator.GetObject(GetType(ItenAppts), "tcp://localhost:" & port & "/tenOutlookCalendar"), ItenAppts)

        ' Although the range starts at 3:00 PM on 3/1, the midnight item of 3/1 is expected while
        ' 2/29 11:59 PM and 3/8 midnight are not. The window runs from 3/1 00:00 through 3/7 11:59
        ' PM.
        Dim rows = client.GetAppointments("", #3/1/2008 3:00 PM#, 7)

        ' Each row is Start, End, subject and AllDayEvent as text. A Nothing subject is expected
        ' as ten asterisks.
        Assert.Equal({
            New String() {noSubject.Start.ToString, noSubject.End.ToString, "**********", "False"},
            New String() {allDay.Start.ToString, allDay.End.ToString, "Holiday", "True"},
            New String() {last.Start.ToString, last.End.ToString, "Last minute", "False"}}, rows.ToArray())
    End Sub

    <Fact>
    Public Sub NamedFolderGivesItsAppointmentsOrOneErrorRow()
        ' Chores is created as a tasks folder beside the calendar subfolder Work.
        Dim work = Calendar.Folders.Add("Work", Outlook.OlDefaultFolders.olFolderCalendar)
        AddAppointment(work, #3/2/2008 9:00 AM#, "Meeting")
        Calendar.Folders.Add("Chores", Outlook.OlDefaultFolders.olFolderTasks)
        Dim server As New tenOutlookCalendar

        ' The (0)(2) index picks the subject column of the first row.
        Assert.Equal("Meeting", server.GetAppointments("Work", #3/1/2008#, 7)(0)(2))
        ' A bad folder yields one four-column row naming the server, the method and the problem,
        ' with an empty last column.
        Assert.Equal({New String() {"tenOutlookServer", "GetAppointments", "Folder=Nowhere   this folder was not found", ""}}, server.GetAppointments("Nowhere", #3/1/2008#, 7).ToArray())
        Assert.Equal({New String() {"tenOutlookServer", "GetAppointments", "Folder=Chores   this folder is not a Calendar", ""}}, server.GetAppointments("Chores", #3/1/2008#, 7).ToArray())
    End Sub
End Class

Public Class MailListTests
    ''' <summary>
    ''' The directory is created and the file written before Read runs, so each case fixes the exact
    ''' file contents it checks.
    ''' </summary>
    Private Shared Function Lines(ByVal Path As String, ByVal Text As String, ByVal Read As Func(Of ArrayList)) As Object()
        System.IO.Directory.CreateDirectory("d:/Files/MailList")
        System.IO.File.WriteAllText(Path, Text)
        Return Read().ToArray()
    End Function

    <Fact>
    Public Sub GetDatesGivesEveryLine()
        Dim server As New tenOutlookCalendar
        ' A trailing CRLF adds no entry, while the blank middle line stays an empty string. An
        ' empty file gives no lines.
        Assert.Equal({"3/1/2008", "", "3/15/2008"}, Lines("d:\Files\MailList\Dates.txt", "3/1/2008" & vbCrLf & vbCrLf & "3/15/2008" & vbCrLf, AddressOf server.GetDates))
        Assert.Empty(Lines("d:\Files\MailList\Dates.txt", "", AddressOf server.GetDates))
    End Sub

    <Fact>
    Public Sub GetNumbersGivesEveryLine()
        Dim server As New tenOutlookCalendar
        ' Bare LF separators split the same way, and with no final newline the last line is still
        ' kept.
        Assert.Equal({"555-0100", "", "555-0199"}, Lines("d:\Files\MailList\MailList.txt", "555-0100" & vbLf & vbLf & "555-0199", AddressOf server.GetNumbers))
        Assert.Empty(Lines("d:\Files\MailList\MailList.txt", "", AddressOf server.GetNumbers))
    End Sub
End Class
