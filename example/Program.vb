Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports Microsoft.Office.Interop
Imports tenOutlookClasses
Imports tenRemoteInterfaces

' Usage: example.exe Folder StartDate NumberOfDays   (an empty Folder means the default calendar)
Module Program
    ''' <summary>
    ''' Items.Add puts the new item in this folder's own list. An all-day event runs a full day from
    ''' Start; any other item lasts one hour, so 3/10/2008 9:00 AM ends at 10:00 AM.
    ''' </summary>
    Sub AddAppointment(ByVal Folder As Outlook.MAPIFolder, ByVal Start As Date, ByVal Subject As String, Optional ByVal AllDay As Boolean = False)
        Dim item As Outlook.AppointmentItem = Folder.Items.Add(Outlook.OlItemType.olAppointmentItem)
        item.Start = Start
        item.End = If(AllDay, Start.AddDays(1), Start.AddHours(1))
        item.Subject = Subject
        item.AllDayEvent = AllDay
    End Sub

    ''' <summary>
    ''' args must hold at least three entries: a folder name, a date that CDate can parse and a day
    ''' count that CDbl accepts. Otherwise the indexing or the conversion throws after seeding and
    ''' hosting.
    ''' </summary>
    Sub Main(ByVal args As String())
        ' The user's calendar, as it would stand in Outlook.
        Dim calendar = New Outlook.Application().GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
        AddAppointment(calendar, #3/10/2008 9:00 AM#, "Board meeting")
        AddAppointment(calendar, #3/5/2008 2:00 PM#, Nothing)
        AddAppointment(calendar, #3/3/2008#, "Holiday", True)
        AddAppointment(calendar, #3/1/2008 9:00 AM#, "Staff meeting")
        ' Folders.Add stores the folder under its name, so a second Add of "Work" would replace
        ' the folder and drop its items. Passing Work as the Folder argument reads this subfolder
        ' instead of the default calendar.
        AddAppointment(calendar.Folders.Add("Work", Outlook.OlDefaultFolders.olFolderCalendar), #3/4/2008 11:00 AM#, "Project review")

        ' The host: publish tenOutlookCalendar on this machine.
        ChannelServices.RegisterChannel(New TcpChannel(8085), False)
        ' SingleCall builds a new tenOutlookCalendar for every remote call. The seeded default
        ' calendar still outlives each call because NameSpace keeps default folders in a Shared
        ' dictionary.
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(tenOutlookCalendar), "tenOutlookCalendar", WellKnownObjectMode.SingleCall)

        ' A client that holds only the interface.
        Dim appts = CType(Activator.GetObject(GetType(ItenAppts), "tcp://localhost:8085/tenOutlookCalendar"), ItenAppts)
        ' Each element of the returned ArrayList is one String array, joined here into a single
        ' line per appointment.
        For Each row As String() In appts.GetAppointments(args(0), CDate(args(1)), CDbl(args(2)))
            Console.WriteLine(String.Join(" | ", row))
        Next

        ' Casting to the class rather than ItenAppts reaches GetDates and GetNumbers, which the
        ' interface does not declare.
        Dim server = CType(Activator.GetObject(GetType(tenOutlookCalendar), "tcp://localhost:8085/tenOutlookCalendar"), tenOutlookCalendar)
        Console.WriteLine("Dates:")
        For Each line As String In server.GetDates()
            Console.WriteLine(line)
        Next
        Console.WriteLine("Mail list:")
        For Each line As String In server.GetNumbers()
            Console.WriteLine(line)
        Next
    End Sub
End Module
