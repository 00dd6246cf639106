' Calls the started site as a user's client does; the jobs share the site's Application state, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Site
    Function Professor(ByVal query As String) As String
        Return New System.Net.WebClient().DownloadString("http://localhost/garvonor/WebApplication2/WebForm7.aspx?" & query)
    End Function

    Function Student(ByVal query As String) As String
        Return New System.Net.WebClient().DownloadString("http://localhost/garvonor/WebApplication2/WebForm1.aspx?" & query)
    End Function

    ' Ghopper opens 10:00 to 11:30 on day, a Monday, and alice books the first two slots.
    Sub Book(ByVal day As String)
        Professor("flag=1&ussr=ghopper&pswd=cobol59")
        Professor("flag=2&weekbeg=" & day & "&wkday=Monday&offhrstart=10:00&offhrend=11:30")
        Student("flag=1&ussr=alice&pswd=wonderland")
        Student("flag=2&prof=ghopper&appdate=" & day)
        Student("flag=3&slot=1&purp=Exam review")
        Student("flag=3&slot=1&purp=Lab report")
    End Sub

    Function MailLog() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        While Not System.IO.File.Exists(System.IO.Path.Combine(folder, "start.sh"))
            folder = System.IO.Path.GetDirectoryName(folder.TrimEnd("/"c))
        End While
        Return System.IO.File.ReadAllText(System.IO.Path.Combine(folder, "run", "mail.log"))
    End Function
End Module
