''' <summary>
''' Drives the professor page through its numbered flags and checks the plain text each one returns.
''' Calls share the Site module's session cookie, so a login from Book or an earlier call authorises
''' the later flags, while a fresh CookieContainer stands for a visitor without that session.
''' </summary>
Public Class ProfessorTests
    Const Slots As String = "(1)10:00:00 AM-10:30:00 AM  (2)10:30:00 AM-11:00:00 AM  "

    <Fact>
    Public Sub LogInChecksThePassword()
        Assert.Equal("Invalid Password", Professor("flag=1&ussr=ghopper&pswd=cobol60"))
        Assert.Equal("Invalid Password", Professor("flag=1&ussr=ghoper&pswd=cobol59"))
        Assert.Equal("Login Successful", Professor("flag=1&ussr=ghopper&pswd=cobol59"))
        Assert.True(New WebService2.Service1().profpswd("ghopper", "cobol59"))
    End Sub

    <Fact>
    Public Sub OfficeHoursOpenOnTheNamedWeekdayAsFreeSlots()
        Professor("flag=1&ussr=ghopper&pswd=cobol59")
        Professor("flag=2&weekbeg=11/30/2026&wkday=Thursday&offhrstart=14:00&offhrend=15:30")
        ' Hours 14:00 to 15:30 split into three half-hour slots, and the student asks for the
        ' Thursday of the week given in weekbeg, so all three show as free.
        Assert.Equal("(1)2:00:00 PM-2:30:00 PM  (2)2:30:00 PM-3:00:00 PM  (3)3:00:00 PM-3:30:00 PM  ",
                     Student("flag=2&prof=ghopper&appdate=12/3/2026"))
    End Sub

    <Fact>
    Public Sub ListsTheDaysBookedSlots()
        Dim day As String = "12/7/2026"
        Book(day)
        Assert.Equal(Slots, Professor("flag=3&apdate=" & day))
    End Sub

    <Fact>
    Public Sub ShowsTheDaysAppointments()
        Dim day As String = "12/14/2026"
        Book(day)
        ' another professor logs in meanwhile, in a session of his own
        Professor("flag=1&ussr=aturing&pswd=enigma36", New System.Net.CookieContainer)
        Assert.Equal("(1)Time :10:00:00 AM-10:30:00 AM Student name :Alice Liddell Purpose :Exam review " &
                     "(2)Time :10:30:00 AM-11:00:00 AM Student name :Alice Liddell Purpose :Lab report ",
                     Professor("flag=4&dispdate=" & day))
    End Sub

    <Fact>
    Public Sub CancelsASlotAndMailsTheNotice()
        Dim day As String = "12/21/2026"
        Book(day)
        Professor("flag=3&apdate=" & day)
        ' Cancelling from a session where no professor is logged in is expected to fail with an
        ' HTTP error. The cancel after it uses slot 1 of the list fetched just above, which leaves
        ' only the 10:30 slot booked.
        Assert.Throws(Of System.Net.WebException)(Function() Professor("flag=5&slot=1", New System.Net.CookieContainer))
        Professor("flag=5&slot=1")
        Assert.Equal("(1)10:30:00 AM-11:00:00 AM  ", Professor("flag=3&apdate=" & day))
        Assert.Contains("b'To: <5550201@sms.example>'" & vbLf & "b'Subject: Cancellation'", MailLog())
        Assert.Contains("b'Your Appointment at 10:00:00 AM-10:30:00 AM on " & day & " is cancelled'", MailLog())
    End Sub
End Class
