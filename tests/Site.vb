' Calls the started site as a user's client does, keeping the session cookie; tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Site
    ' The session cookie of the visitor that the tests are, unless a call names another visitor.
    ReadOnly Visitor As New System.Net.CookieContainer

    Function Professor(ByVal query As String, Optional ByVal other As System.Net.CookieContainer = Nothing) As String
        Return Fetch("WebForm7.aspx?" & query, If(other, Visitor))
    End Function

    Function Student(ByVal query As String, Optional ByVal other As System.Net.CookieContainer = Nothing) As String
        Return Fetch("WebForm1.aspx?" & query, If(other, Visitor))
    End Function

    Function Fetch(ByVal page As String, ByVal cookies As System.Net.CookieContainer) As String
        Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create("http://localhost/garvonor/WebApplication2/" & page)
        request.CookieContainer = cookies
        Using reader As New System.IO.StreamReader(request.GetResponse().GetResponseStream())
            Return reader.ReadToEnd()
        End Using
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
