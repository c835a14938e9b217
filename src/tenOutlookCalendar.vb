' Reads appointments from the local Outlook calendar, or a named subfolder of it, for a range of
' days and returns each one as a four-string row (start, end, subject, all-day flag) in an
' ArrayList. The class derives from MarshalByRefObject, so remote callers use it by reference
' through the ItenAppts interface. Folder problems come back as a single row whose first two
' entries name the server and the method. Two further functions load text files line by line into
' ArrayLists.
Imports tenRemoteInterfaces
Imports Microsoft.Office.Interop

Public Class tenOutlookCalendar
    Inherits MarshalByRefObject
    Implements tenRemoteInterfaces.ItenAppts

    Function GetAppointments(ByVal Folder As String, ByVal StartDate As Date, ByVal NumberOfDays As Double) As System.Collections.ArrayList Implements ItenAppts.GetAppointments
        Dim myfolder As Outlook.MAPIFolder
        Dim myitems As Outlook.Items
        Dim myitem As Outlook.AppointmentItem
        Dim strings(3) As String
        Dim dates As New System.Collections.ArrayList
        Dim restriction As String

        Dim app As New Outlook.Application()
        Dim ns As Outlook.NameSpace = app.GetNamespace("MAPI")
        myfolder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)

        If Folder.Length > 0 Then     'unless a folder is given here the default calendar is assumed
            ' A non-empty name is looked up only among the direct subfolders of the default
            ' calendar.
            myfolder = myfolder.Folders(Folder)
        End If
        If IsNothing(myfolder) Then    'if the folder is still not found then say that the folder is not found
            strings(0) = "tenOutlookServer"
            strings(1) = "GetAppointments"
            strings(2) = "Folder=" & Folder & "   this folder was not found"
            strings(3) = ""
            dates.Add(strings)
            Return dates
        End If

        If Not myfolder.DefaultItemType = Outlook.OlItemType.olAppointmentItem Then   'make sure the target folder is a calendar and not some other type
            strings(0) = "tenOutlookServer"
            strings(1) = "GetAppointments"
            strings(2) = "Folder=" & Folder & "   this folder is not a Calendar"
            strings(3) = ""
            dates.Add(strings)
            Return dates
        End If
        myitems = myfolder.Items
        ' Outlook needs the items sorted by Start before IncludeRecurrences and Restrict, so that
        ' recurring appointments expand into separate occurrences in start order.
        myitems.Sort("[Start]")

        ' The range runs from midnight on StartDate to 11:59 PM on the last day; NumberOfDays 3
        ' ends two days after StartDate, and 1 covers StartDate alone.
        restriction = "[Start] >= '"                   'build a restriction to isolate first and last days
        restriction &= Format(StartDate, "M/d/yy") & " 00:00 AM"
        restriction &= "' and [Start] <= '"
        restriction &= Format(StartDate.AddDays(NumberOfDays - 1), "M/d/yy") & " 11:59 PM'"

        myitems.IncludeRecurrences = True
        Dim restrictedItems As Outlook.Items = myitems.Restrict(restriction)

        dates.Clear()
        For Each myitem In restrictedItems
            Dim row As String()
            ReDim row(3)

            row(0) = myitem.Start.ToString
            row(1) = myitem.End.ToString
            If myitem.Subject Is Nothing Then
                ' A missing subject becomes asterisks, so every row holds four non-null strings.
                row(2) = "**********"
            Else
                row(2) = myitem.Subject
            End If
            row(3) = myitem.AllDayEvent.ToString
            dates.Add(row)
        Next

        ' References are dropped and GC.Collect runs after Quit so the COM objects of the Outlook
        ' instance created above are released.
        myfolder = Nothing
        myitems = Nothing
        ns = Nothing
        app.Quit()
        app = Nothing
        GC.Collect()

        Return dates
    End Function


    ''' <summary>
    ''' Returns one entry per line of a fixed file, in file order; an empty file gives an empty
    ''' list.
    ''' </summary>
    Public Function GetDates() As System.Collections.ArrayList

        Dim sr As New System.IO.StreamReader("d:\Files\MailList\Dates.txt")
        Dim Dates As New System.Collections.ArrayList
        Dim line As String

        Do
            line = sr.ReadLine
            If IsNothing(line) Then Exit Do
            Dates.Add(line)
        Loop
        sr.Close()
        Return Dates

    End Function
    Public Function GetNumbers() As System.Collections.ArrayList

        Dim sr As New System.IO.StreamReader("d:\Files\MailList\MailList.txt")
        Dim Numbers As New System.Collections.ArrayList
        Dim line As String

        Do
            line = sr.ReadLine
            If IsNothing(line) Then Exit Do
            Numbers.Add(line)
        Loop
        sr.Close()
        Return Numbers
    End Function
End Class
