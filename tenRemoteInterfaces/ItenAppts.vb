''' <summary>
''' The contract that remote clients hold: tenOutlookCalendar implements it on the server.
''' </summary>
Public Interface ItenAppts
    Function GetAppointments(ByVal Folder As String, ByVal StartDate As Date, ByVal NumberOfDays As Double) As System.Collections.ArrayList
End Interface
