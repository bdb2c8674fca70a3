''' <summary>
''' One calendar event as the calendar's WebMethods serialize it: start and end in Unix seconds.
''' </summary>
Public Class CalendarDTO
    Public Property StartDate As Long
    Public Property EndDate As Long
    Public Property title As String
End Class
