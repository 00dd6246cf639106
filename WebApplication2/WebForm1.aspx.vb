Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
''' <summary>
''' Answers one request per page load, with the action chosen by the flag query value. Results go
''' back as plain text written to the response. Several actions depend on Session values stored by
''' an earlier action in the same session.
''' </summary>
Public Class WebForm1
    Inherits System.Web.UI.Page
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Session order: flag 1 stores Session("stnum"), which flags 3 to 6 pass on. Flag 2 stores
    ''' Session("dynum") for flag 3, and flag 4 stores Session("prfnd") and Session("appdatec") for
    ''' flag 6. Running a later flag first passes Nothing from Session to the service.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim thewebsrv As New WebService2.Service1
        Dim prfnd, appctd As Integer
        'Put user code to initialize the page here
        Dim s1, dispdate, ussr, pswd, profname, slotd, appdate1, purpose, slot, profn As String
        Dim appslotc As Integer
        Dim appslot As String
        Dim rowob5, rowob6, rowob, rowob7 As DataRow
        Dim purposd As String
        Dim slotk As String
        Dim j As Integer = 0

        ' The flag is converted with CInt, so a non-numeric value throws before any case runs. The
        ' string case labels are compared numerically against the Integer, so "01" also selects
        ' case 1.
        Select Case CInt(Request.QueryString("flag"))
            Case "1"
                ussr = Request.QueryString("ussr")
                pswd = Request.QueryString("pswd")
                Dim rolid As String = "students"


                Dim cred1 As New MessageGrid.ftpLogin(ussr, pswd, rolid)
                ' Session("stnum") is set only when login returns True; a failed attempt leaves
                ' whatever an earlier login in this session stored.
                If cred1.login = True Then
                    Session("stnum") = thewebsrv.stuids(ussr)
                    s1 = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + s1
                    Response.Write("Login Successful")

                Else
                    s1 = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + s1
                    Response.Write("Invalid Password")
                End If

            Case "2"

                profname = Request.QueryString("prof")
                prfnd = thewebsrv.prfid(profname)
                appdate1 = Request.QueryString("appdate")
                ' Session("dynum") is kept for flag 3, which re-reads this same slot list to turn
                ' the chosen number back into a slot value.
                Session("dynum") = thewebsrv.dayid(prfnd, appdate1)
                Dim dst As DataSet = thewebsrv.apslots(Session("dynum"))
                j = 0
                ' Each row is printed as a 1-based number in parentheses, then the HTML-encoded
                ' slot and two spaces, e.g. three rows give "(1)a  (2)b  (3)c  ". These numbers
                ' are what flag 3 expects back in its slot value.
                While (j < dst.Tables("appnt1_appt").Rows.Count)
                    rowob = dst.Tables("appnt1_appt").Rows(j)
                    slot = rowob("slot")
                    s1 = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + s1
                    Response.Write("(")
                    Response.Write(j + 1)
                    Response.Write(")")
                    Response.Write(Server.HtmlEncode(slot))
                    Response.Write("  ")
                    j = j + 1
                End While

            Case "3"
                slot = Request.QueryString("slot")
                purpose = Request.QueryString("purp")


                Dim chekds As DataSet = thewebsrv.apslots(Session("dynum"))
                j = 0
                ' Maps the 1-based number back to a row: slot "2" matches j = 1, the second row. A
                ' number that matches no row leaves appslot Nothing, and a non-numeric slot throws
                ' in CType. The mapping assumes the list comes back in the same order flag 2
                ' printed it.
                While (j < chekds.Tables("appnt1_appt").Rows.Count)
                    rowob5 = chekds.Tables("appnt1_appt").Rows(j)
                    If (CType(slot, Double) = (j + 1)) Then
                        appslot = rowob5("slot")
                    End If
                    j = j + 1
                End While
                ' The day id comes from flag 2 and the student id from flag 1, both read from
                ' Session.
                thewebsrv.appnt(Session("dynum"), appslot, Session("stnum"), purpose)
            Case "4"
                profn = Request.QueryString("profn")
                ' Both values are saved for flag 6, which recomputes the day id from them and
                ' repeats this same listing.
                Session("prfnd") = thewebsrv.prfid(profn)
                Session("appdatec") = Request.QueryString("appdatec")
                ' Uses the same numbered format as flag 2, but the rows come from studisp for the
                ' student id and the date given.
                Dim dstatc As DataSet = thewebsrv.studisp(Session("stnum"), Session("appdatec"))
                j = 0
                While (j < dstatc.Tables("appnt1_appt").Rows.Count)
                    rowob6 = dstatc.Tables("appnt1_appt").Rows(j)
                    slotk = rowob6("slot")
                    s1 = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + slotk
                    Response.Write("(")
                    Response.Write(j + 1)
                    Response.Write(")")
                    Response.Write(Server.HtmlEncode(slotk))
                    Response.Write("  ")
                    j = j + 1
                End While


            Case "6"
                ' The query string is converted implicitly to Integer, so a non-numeric value
                ' throws here.
                appslotc = (Request.QueryString("appslotc"))
                appctd = thewebsrv.dayid(Session("prfnd"), Session("appdatec"))
                ' Fetches the same list flag 4 printed, so the number appslotc selects the row
                ' that number labelled then, provided the data did not change in between.
                Dim dstatc As DataSet = thewebsrv.studisp(Session("stnum"), Session("appdatec"))


                j = 0
                While (j < dstatc.Tables("appnt1_appt").Rows.Count)
                    rowob6 = dstatc.Tables("appnt1_appt").Rows(j)
                    If (appslotc = (j + 1)) Then
                        slotd = rowob6("slot")
                    End If
                    j = j + 1
                End While
                ' The cancellation call runs before the mail is built, so an exception from Send
                ' is raised after cancl has already run.
                thewebsrv.cancl(appctd, slotd)
                Dim mail As System.Web.Mail.MailMessage
                mail = New System.Web.Mail.MailMessage
                ' The recipient address comes from pfsms for the professor id saved by flag 4.
                mail.To = thewebsrv.pfsms(Session("prfnd"))
                mail.From = "garvonor@landenor.edu" ' replace this address with your e-mail address.
                mail.BodyFormat = Web.Mail.MailFormat.Text 'Text Format
                mail.Subject = "Cancellation"
                mail.Body = "Your Appointment on " + Session("appdatec") + " is cancelled"
                ' SmtpServer is a shared setting on SmtpMail, so it must be set before Send and
                ' stays in effect for later sends in the same process.
                System.Web.Mail.SmtpMail.SmtpServer = "mail.landenor.edu"
                System.Web.Mail.SmtpMail.Send(mail)


            Case "5"
                dispdate = Request.QueryString("dispdate")
                ' Unlike flags 2 and 4, this takes the date straight from the query string and
                ' writes nothing to Session.
                Dim dstdatedis As DataSet = thewebsrv.studisp(Session("stnum"), dispdate)
                j = 0
                ' Each entry reads "(n)Profname :x Date :y Time :z Purpose :w ", with every value
                ' HTML-encoded and taken from the pfname, weebeg, slot and purpose columns.
                While (j < dstdatedis.Tables("appnt1_appt").Rows.Count)
                    rowob7 = dstdatedis.Tables("appnt1_appt").Rows(j)
                    profname = rowob7("pfname")
                    Dim appdate11 As String = rowob7("weebeg")
                    slotd = rowob7("slot")
                    purposd = rowob7("purpose")
                    s1 = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + s1
                    Response.Write("(")
                    Response.Write(j + 1)
                    Response.Write(")")
                    Response.Write("Profname :")
                    Response.Write(Server.HtmlEncode(profname))
                    Response.Write(" ")
                    Response.Write("Date :")
                    Response.Write(Server.HtmlEncode(appdate11))
                    Response.Write(" ")
                    Response.Write("Time :")
                    Response.Write(Server.HtmlEncode(slotd))
                    Response.Write(" ")
                    Response.Write("Purpose :")
                    Response.Write(Server.HtmlEncode(purposd))
                    Response.Write(" ")
                    j = j + 1
                End While

        End Select


    End Sub
End Class
