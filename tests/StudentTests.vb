''' <summary>
''' Drives the student page the same way as the professor tests. Book opens three half-hour slots on
''' a Monday, and alice takes the first two. The tests then check the free, booked and appointment
''' lists, cancelling, and the mail that a cancellation sends; the last test calls the web service
''' proxy directly.
''' </summary>
Public Class StudentTests
    <Fact>
    Public Sub LogInChecksTheFtpPassword()
        Assert.Equal("Invalid Password", Student("flag=1&ussr=alice&pswd=wonderlant"))
        Assert.Equal("Login Successful", Student("flag=1&ussr=alice&pswd=wonderland"))
    End Sub

    <Fact>
    Public Sub BookedSlotsAreNoLongerFree()
        Dim day As String = "1/4/2027"
        Book(day)
        Assert.Equal("(1)11:00:00 AM-11:30:00 AM  ", Student("flag=2&prof=ghopper&appdate=" & day))
        ' A purpose of 250 characters is expected to make the booking request fail with an HTTP
        ' error.
        Assert.Throws(Of System.Net.WebException)(Function() Student("flag=3&slot=1&purp=" & New String("x"c, 250)))
        Assert.Equal("", Student("flag=2&prof=ghoper&appdate=" & day))
    End Sub

    <Fact>
    Public Sub ListsOwnBookedSlots()
        Dim day As String = "1/11/2027"
        Book(day)
        Assert.Equal("(1)10:00:00 AM-10:30:00 AM  (2)10:30:00 AM-11:00:00 AM  ", Student("flag=4&profn=ghopper&appdatec=" & day))
    End Sub

    <Fact>
    Public Sub ShowsOwnAppointments()
        Dim day As String = "1/18/2027"
        Book(day)
        Assert.Equal("(1)Profname :Grace Hopper Date :" & day & " Time :10:00:00 AM-10:30:00 AM Purpose :Exam review " &
                     "(2)Profname :Grace Hopper Date :" & day & " Time :10:30:00 AM-11:00:00 AM Purpose :Lab report ",
                     Student("flag=5&dispdate=" & day))
        ' Without the session cookie no student is logged in, and the list comes back empty.
        Assert.Equal("", Student("flag=5&dispdate=" & day, New System.Net.CookieContainer))
    End Sub

    <Fact>
    Public Sub CancelsOwnSlotAndMailsTheProfessor()
        Dim day As String = "1/25/2027"
        Book(day)
        Student("flag=4&profn=ghopper&appdatec=" & day)
        ' Slot 2 refers to the list of alice's booked slots fetched just above, so cancelling it
        ' frees 10:30 and leaves 10:00.
        Student("flag=6&appslotc=2")
        Assert.Equal("(1)10:00:00 AM-10:30:00 AM  ", Student("flag=4&profn=ghopper&appdatec=" & day))
        Assert.Contains("b'To: <5550101@sms.example>'" & vbLf & "b'Subject: Cancellation'", MailLog())
        Assert.Contains("b'Your Appointment on " & day & " is cancelled'", MailLog())
    End Sub

    <Fact>
    Public Sub ProxyReadsTheProfessorsNames()
        Dim names As DataTable = New WebApplication2.localhost.Service1().pfnm().Tables("appnt1_profinfo")
        Assert.Equal({"Grace Hopper", "Alan Turing"}, names.Rows.Cast(Of DataRow)().Select(Function(row) CStr(row("pfname"))))
    End Sub
End Class
