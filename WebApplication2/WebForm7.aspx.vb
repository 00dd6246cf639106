Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
''' <summary>
''' Handles one request per page load, chosen by the flag query value, and writes plain-text results
''' to the response. Flag 2 builds 30-minute slots for a day; the other flags log in, list, or
''' cancel entries.
''' </summary>
Public Class WebForm7
    Inherits System.Web.UI.Page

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
    ''' Session order: flag 1 stores Session("pfidn"), which every other flag uses. Flag 3 stores
    ''' Session("daynum") and Session("apdate"), which flag 5 relies on.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim thewebsrv As New WebService2.Service1
        Dim prof, profuser, pwd, inb, chdd As String

        Dim dnumber, j As Integer

        Dim beginhr, endhr, endtime As String
        Dim offhrbg, offhren As Date
        Dim weekds As Date
        Dim datehr As Integer
        Dim rowob, rowob5 As DataRow
        Dim purp, stuname As String
        Dim checkd, appdatec As String
        Dim slotnum, apslotc As String
        Dim weby As DataRow
        Dim slotd As String

        Dim flag As String = Request.QueryString("flag")

        ' The flag is compared as a string, so only the exact texts "1" to "5" select a case;
        ' anything else writes nothing.
        Select Case flag
            Case "1"
                profuser = Request.QueryString("ussr")
                pwd = Request.QueryString("pswd")
                Dim ispwd As Boolean
                ispwd = thewebsrv.profpswd(profuser, pwd)
                If (ispwd) Then
                    ' Session("pfidn") is set only when profpswd returns True.
                    Session("pfidn") = thewebsrv.prfid(profuser)
                    prof = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + prof
                    Response.Write("Login Successful")
                Else
                    prof = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + prof
                    Response.Write("Invalid Password")
                End If

            Case "2"

                weekds = CType(Request.QueryString("weekbeg"), DateTime)
                inb = Request.QueryString("wkday")
                ' The day offset from weekbeg is 0 for Monday through 4 for Friday. Any other
                ' wkday leaves datehr at 0, so the Monday date is used.
                If (inb = "Monday") Then
                    datehr = 0
                ElseIf (inb = "Tuesday") Then
                    datehr = 1
                ElseIf (inb = "Wednesday") Then
                    datehr = 2
                ElseIf (inb = "Thursday") Then
                    datehr = 3
                ElseIf (inb = "Friday") Then
                    datehr = 4
                End If
                offhrbg = CType(Request.QueryString("offhrstart"), DateTime)
                offhren = CType(Request.QueryString("offhrend"), DateTime)
                ' For example, a Monday weekbeg with wkday "Wednesday" gives the date two days
                ' later, turned into a string in the current culture's format. The same string
                ' goes to both officedays and dayid.
                checkd = CType(DateAdd(DateInterval.Day, datehr, weekds), String)
                thewebsrv.officedays(Session("pfidn"), checkd)
                ' dayid is called after officedays with the same arguments, and its result is
                ' attached to every slot added below.
                dnumber = thewebsrv.dayid(Session("pfidn"), checkd)
                beginhr = CType(offhrbg, String)
                endhr = CType(offhren, String)


                ' This is the total number of minutes from start to end; DateDiff returns Long,
                ' which is narrowed to Integer here. If the end is not after the start, the loop
                ' never runs.
                Dim looplimit As Integer = DateDiff(DateInterval.Minute, offhrbg, offhren)
                j = 0
                ' Each pass adds one slot "start-end", where the end is offhrbg plus j and becomes
                ' the next start. Because the check comes before adding 30, a span not divisible
                ' by 30 gets one extra whole slot: 9:00 to 10:15 is 75 minutes, so j becomes 30,
                ' 60 and 90, giving three slots with the last ending at 10:30.
                While looplimit > j

                    j = j + 30
                    endtime = beginhr & "-"
                    beginhr = CType(DateAdd(DateInterval.Minute, j, offhrbg), String)
                    endtime = endtime & beginhr
                    thewebsrv.officehrs(dnumber, endtime)

                End While


            Case "3"

                chdd = Request.QueryString("apdate")
                ' The day id and date are saved for flag 5, which re-reads this list and puts the
                ' date in its mail.
                Session("daynum") = thewebsrv.dayid(Session("pfidn"), chdd)
                Session("apdate") = chdd
                Dim ds1 As DataSet = thewebsrv.profdisp(Session("daynum"))
                j = 0
                ' Rows are printed as "(1)slot  (2)slot  " with 1-based numbers, which are what
                ' flag 5 expects back.
                While (j < ds1.Tables("appnt1_appt").Rows.Count)
                    rowob = ds1.Tables("appnt1_appt").Rows(j)
                    slotd = rowob("slot")
                    prof = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + CType(j, String)
                    Response.Write("(")
                    Response.Write(j + 1)
                    Response.Write(")")
                    Response.Write(Server.HtmlEncode(slotd))
                    Response.Write("  ")
                    j = j + 1
                End While

            Case "5"
                slotnum = Request.QueryString("slot")
                Dim chekds1 As DataSet = thewebsrv.profdisp(Session("daynum"))
                j = 0
                ' Maps the number back to a row, so slot "1" is row 0. A number with no matching
                ' row leaves apslotc Nothing, and a non-numeric value throws in CType.
                While (j < chekds1.Tables("appnt1_appt").Rows.Count)
                    rowob5 = chekds1.Tables("appnt1_appt").Rows(j)
                    If (CType(slotnum, Double) = (j + 1)) Then
                        apslotc = rowob5("slot")
                    End If
                    j = j + 1
                End While
                ' The cancellation call runs before the mail, so an exception from Send comes
                ' after cancl has already run.
                thewebsrv.cancl(Session("daynum"), apslotc)
                Dim mail As System.Web.Mail.MailMessage
                mail = New System.Web.Mail.MailMessage
                ' The recipient comes from stsms, called with the professor id from Session.
                mail.To = thewebsrv.stsms(Session("pfidn"))
                mail.From = "garvonor@landenor.edu" ' replace this address with your e-mail address.
                mail.BodyFormat = Web.Mail.MailFormat.Text 'Text Format
                mail.Subject = "Cancellation"
                ' The body combines the slot text with the date saved by flag 3, e.g. "Your
                ' Appointment at <slot> on <date> is cancelled".
                mail.Body = "Your Appointment at " & apslotc & " on " & Session("apdate") & " is cancelled"
                System.Web.Mail.SmtpMail.SmtpServer = "mail.landenor.edu"
                System.Web.Mail.SmtpMail.Send(mail)
            Case "4"

                appdatec = Request.QueryString("dispdate")
                ' The day id is looked up fresh and nothing is stored in Session, so this listing
                ' has no effect on flag 5.
                Dim dedis As Integer = thewebsrv.dayid(Session("pfidn"), appdatec)
                Dim profdiscall As DataSet = thewebsrv.profdisp(dedis)
                j = 0
                ' Each entry reads "(n)Time :slot Student name :name Purpose :text ", with every
                ' value HTML-encoded and taken from the slot, stuname and purpose columns.
                While (j < profdiscall.Tables("appnt1_appt").Rows.Count)
                    weby = profdiscall.Tables("appnt1_appt").Rows(j)
                    slotd = weby("slot")
                    stuname = weby("stuname")
                    purp = weby("purpose")
                    prof = "http://people.landenor.edu/~garvonor/redirect.php?hello=" + slotd
                    Response.Write("(")
                    Response.Write(j + 1)
                    Response.Write(")")
                    Response.Write("Time :")
                    Response.Write(Server.HtmlEncode(slotd))
                    Response.Write(" ")
                    Response.Write("Student name :")
                    Response.Write(Server.HtmlEncode(stuname))
                    Response.Write(" ")
                    Response.Write("Purpose :")
                    Response.Write(Server.HtmlEncode(purp))
                    Response.Write(" ")
                    j = j + 1
                End While



        End Select

    End Sub
End Class
