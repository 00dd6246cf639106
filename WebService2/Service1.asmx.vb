Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Exposes appointment scheduling as SOAP web methods. Each method opens its own SqlConnection to
''' the same database, runs one parameterized statement and closes the connection again, so no state
''' is kept between calls. The methods share one convention for slots: a free slot has a NULL
''' student id and a purpose of a single space. officehrs creates slots that way, apslots lists
''' them, appnt fills them and cancl restores them.
''' </summary>
<WebService(Namespace:="http://tempuri.org/WebService2/Service1")> _
Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Builds the designer-managed component container through InitializeComponent before any web
    ''' method runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Releases the designer container only on an explicit dispose (disposing True). The base class
    ''' is disposed in both cases.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            ' The container is created in InitializeComponent, but the Nothing check keeps Dispose
            ' from failing if construction stopped before that point.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs outside the If so the base WebService always gets its own cleanup, whether or not
        ' disposing is True.
        MyBase.Dispose(disposing)
    End Sub


    ' WebMethod for verifying the profname 
    <WebMethod()> 
    Public Function profid(ByVal profname As String) As Integer
        ' Maps a professor's display name (pfname) to the pid. It fills a DataSet through a data
        ' adapter and reads the first row. It returns 0 when nothing matches, so callers can test
        ' for 0 instead of catching an exception.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        Dim sqlstr As String = "SELECT pid FROM appnt1_profinfo where pfname = @profname"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        ' A Nothing argument becomes an empty string. The parameter then always has a value, and
        ' the query simply matches an empty name.
        SQLAdapter.SelectCommand.Parameters.Add("@profname", SqlDbType.VarChar).Value = If(profname, "")
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        ' The connection is opened before Fill. Fill leaves an already-open connection open, which
        ' is why the explicit Close follows it.
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_profinfo")
        SQLConnection.Close()
        ' No matching name gives 0 rather than an index error on Rows(0).
        If SQlDataset.Tables("appnt1_profinfo").Rows.Count = 0 Then Return 0
        ' If several professors share the name, only the first returned row counts. With no ORDER
        ' BY, which row comes first is up to the database.
        Dim dr As DataRow = SQlDataset.Tables("appnt1_profinfo").Rows(0)
        Dim ab As Integer = CType(dr("pid"), Integer)

        Return ab
    End Function


    ' WebMethod for accepting profs password 
    <WebMethod()> 
    Public Function profpswd(ByVal usr As String, ByVal pswd As String) As Boolean
        ' Checks a professor login. It reads the stored prfpwd for the user name pfusr and
        ' compares it with the supplied password. An unknown user gives False, the same result as
        ' a wrong password.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        Dim sqlstr As String = "SELECT prfpwd FROM appnt1_profinfo where pfusr = @usr"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@usr", SqlDbType.VarChar).Value = If(usr, "")
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_profinfo")
        SQLConnection.Close()
        ' Returning here keeps the caller from telling a missing user apart from a bad password.
        If SQlDataset.Tables("appnt1_profinfo").Rows.Count = 0 Then Return False
        Dim dr As DataRow = SQlDataset.Tables("appnt1_profinfo").Rows(0)
        Dim ab As String = CType(dr("prfpwd"), String)

        ' The result is True only when the first row's stored value equals pswd exactly under VB
        ' string equality. No other row for the same user is checked.
        Return ab = pswd
    End Function


    ' WebMethod for accepting students password
    <WebMethod()> 
    Public Function stupswd(ByVal usr As String, ByVal pswd As String) As Boolean
        ' Student counterpart of profpswd. It reads stupwd from appnt1_stuinfo by the login stusr
        ' and gives False both for an unknown user and for a mismatch.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        Dim sqlstr As String = "SELECT stupwd FROM appnt1_stuinfo where stusr = @usr"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@usr", SqlDbType.VarChar).Value = If(usr, "")
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_stuinfo")
        SQLConnection.Close()
        If SQlDataset.Tables("appnt1_stuinfo").Rows.Count = 0 Then Return False
        Dim dr As DataRow = SQlDataset.Tables("appnt1_stuinfo").Rows(0)
        Dim ab As String = CType(dr("stupwd"), String)

        Return ab = pswd
    End Function

    ' WebMethod for getting the student id
    <WebMethod()> 
    Public Function stuids(ByVal stuser As String) As Integer
        ' Turns a student login (stusr) into the numeric sid. That sid is what appnt stores in
        ' stid and what studisp and stsms take as input. It returns 0 when the login is unknown.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        Dim sqlstr As String = "SELECT sid FROM appnt1_stuinfo where stusr = @stuser"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@stuser", SqlDbType.VarChar).Value = If(stuser, "")
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_stuinfo")
        SQLConnection.Close()
        If SQlDataset.Tables("appnt1_stuinfo").Rows.Count = 0 Then Return 0
        Dim dr As DataRow = SQlDataset.Tables("appnt1_stuinfo").Rows(0)
        Dim ab As Integer = CType(dr("sid"), Integer)

        Return ab
    End Function


    ' WebMethod for verifying the prof user  
    <WebMethod()> 
    Public Function prfid(ByVal profuser As String) As Integer
        ' Like profid, but it matches the login column pfusr rather than the display name. A
        ' signed-in professor can get a pid here without knowing their pfname.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        Dim sqlstr As String = "SELECT pid FROM appnt1_profinfo where pfusr = @profuser"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@profuser", SqlDbType.VarChar).Value = If(profuser, "")
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_profinfo")
        SQLConnection.Close()
        If SQlDataset.Tables("appnt1_profinfo").Rows.Count = 0 Then Return 0
        Dim dr As DataRow = SQlDataset.Tables("appnt1_profinfo").Rows(0)
        Dim ab As Integer = CType(dr("pid"), Integer)

        Return ab
    End Function

    'to book the appointment for given date and slot
    <WebMethod()> Public Function appnt(ByVal idnm As Integer, ByVal sltn As String, ByVal stunum As Integer, ByVal ppose As String) As DataSet
        ' Books a slot. It writes the student id and purpose into the appnt1_appt row for the
        ' given day id and slot. The day id is the daid returned by dayid.
        Dim objConnection As SqlConnection = New SqlConnection("server=dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb")

        Dim objCommand As SqlCommand = New SqlCommand()

        objConnection.Open()

        objCommand.Connection = objConnection

        Dim objTran As SqlTransaction

        ' A transaction is opened on the connection and attached to the command. The update then
        ' commits or rolls back as one unit.
        objTran = objConnection.BeginTransaction()

        objCommand.Transaction = objTran

        Try

            ' The row is found by day id plus slot text. If no row matches, zero rows change, no
            ' error is raised, and the empty transaction still commits.
            objCommand.CommandText = "UPDATE appnt1_appt SET stid = @stunum, purpose = @ppose WHERE appid = @idnm and slot = @sltn"
            objCommand.Parameters.Add("@stunum", SqlDbType.Int).Value = stunum
            ' A Nothing purpose is stored as an empty string. SQL Server ignores trailing spaces
            ' when comparing with =, so apslots would still list that booked slot as free.
            objCommand.Parameters.Add("@ppose", SqlDbType.VarChar).Value = If(ppose, "")
            objCommand.Parameters.Add("@idnm", SqlDbType.Int).Value = idnm
            objCommand.Parameters.Add("@sltn", SqlDbType.VarChar).Value = If(sltn, "")
            objCommand.ExecuteNonQuery()

            objTran.Commit()

            Console.Write("Both Records are written to the database!")

        Catch e As Exception

            ' Transaction Rollback

            objTran.Rollback()

            Console.WriteLine(e.ToString())

            Console.Write("Neither record is written to the database!")

            ' The error is re-thrown only after the rollback and log. The caller still sees the
            ' original exception, and nothing half-written stays in the table.
            Throw

        Finally

            ' Closes the connection on success and on failure, after Commit or Rollback has
            ' finished with the transaction.
            objConnection.Close()

        End Try

    End Function

    'WebMethod to get the slots 
    <WebMethod()> 
    Public Function apslots(ByVal daynum As Integer) As DataSet
        ' Lists the free slots of one day id. It returns the slot column of every appnt1_appt row
        ' for that day whose purpose is still the single-space marker. An unknown day gives an
        ' empty table, not an error.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        ' The ' ' literal must match the marker that officehrs inserts and cancl writes back. If
        ' either one changes, free slots drop out of this list.
        Dim sqlstr As String = "SELECT slot FROM appnt1_appt where appid = @daynum and purpose = ' '"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@daynum", SqlDbType.Int).Value = daynum
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_appt")
        SQLConnection.Close()

        Return SQlDataset
    End Function

    'WebMethod to check for day 
    <WebMethod()> 
    Public Function dayid(ByVal pidn As Integer, ByVal weekbg As String) As Integer
        ' Looks up the day id (daid) for one professor and one week-start string. That id links
        ' appnt1_dates to the appid column of appnt1_appt.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        ' weebeg is compared as text through a VarChar parameter. The caller must send the week
        ' start in the exact form officedays stored it.
        Dim sqlstr As String = "SELECT daid FROM appnt1_dates where pfid = @pidn and weebeg = @weekbg"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@pidn", SqlDbType.Int).Value = pidn
        SQLAdapter.SelectCommand.Parameters.Add("@weekbg", SqlDbType.VarChar).Value = If(weekbg, "")
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_dates")
        SQLConnection.Close()
        ' 0 means the professor has no entry for that week yet. A caller can use this to decide
        ' whether to call officedays first.
        If SQlDataset.Tables("appnt1_dates").Rows.Count = 0 Then Return 0
        Dim dr As DataRow = SQlDataset.Tables("appnt1_dates").Rows(0)
        Dim ab As Integer = CType(dr("daid"), Integer)

        Return ab
    End Function

    'WebMethod to get the prof date entries to display in gridview
    <WebMethod()> 
    Public Function profdisp(ByVal idn As Integer) As DataSet
        ' Returns the booked appointments for one day id: student name, purpose and slot, ready
        ' for a grid.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        ' This is an inner join on stid = sid. Free slots have a NULL stid and never match, so
        ' only booked slots come back. Example: slots A (free) and B (booked by student 42) on day
        ' 7 give one row, for B.
        Dim sqlstr As String = "SELECT stuname,purpose,slot FROM appnt1_appt x,appnt1_stuinfo y where x.appid = @idn and x.stid = y.sid"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@idn", SqlDbType.Int).Value = idn
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_appt")
        SQLConnection.Close()

        Return SQlDataset
    End Function

    'WebMethod  to store officehours
    <WebMethod()> 
    Public Function officedays(ByVal idnum As Integer, ByVal weekbg As String) As DataSet
        ' Registers a week of office hours for a professor by inserting a (pfid, weebeg) row into
        ' appnt1_dates. dayid can then find it. The insert runs inside a transaction that rolls
        ' back and re-throws on error.
        Dim objConnection As SqlConnection = New SqlConnection("server=dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb")
        Dim objCommand As SqlCommand = New SqlCommand()
        objConnection.Open()
        objCommand.Connection = objConnection
        Dim objTran As SqlTransaction
        objTran = objConnection.BeginTransaction()
        objCommand.Transaction = objTran
        Try
            ' The insert names no columns. The two values go in by column position, so the
            ' statement depends on the table's column order and on any other columns filling
            ' themselves.
            objCommand.CommandText = "Insert into appnt1_dates VALUES (@idnum,@weekbg)"
            objCommand.Parameters.Add("@idnum", SqlDbType.Int).Value = idnum
            objCommand.Parameters.Add("@weekbg", SqlDbType.VarChar).Value = If(weekbg, "")
            objCommand.ExecuteNonQuery()
            objTran.Commit()
            Console.Write("Both Records are written to the database!")

        Catch e As Exception

            objTran.Rollback()
            Console.WriteLine(e.ToString())
            Console.Write("Neither record is written to the database!")
            Throw

        Finally
            objConnection.Close()

        End Try

    End Function

    'webmethod to update office hours for the selected day
    <WebMethod()> 
    Public Function officehrs(ByVal idnm As Integer, ByVal slots As String) As DataSet
        ' Adds one open slot to a day. With day id 7 and slot S, it inserts (7, NULL, ' ', S),
        ' which apslots(7) then lists as free.
        Dim objConnection As SqlConnection = New SqlConnection("server=dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb")
        Dim objCommand As SqlCommand = New SqlCommand()
        objConnection.Open()
        objCommand.Connection = objConnection
        Dim objTran As SqlTransaction
        objTran = objConnection.BeginTransaction()
        objCommand.Transaction = objTran
        Try
            ' The values are positional: day id, NULL student, single-space purpose, slot text.
            ' The NULL and ' ' are the free-slot marker the other methods rely on.
            objCommand.CommandText = "Insert into appnt1_appt VALUES (@idnm, NULL ,' ',@slots)"
            objCommand.Parameters.Add("@idnm", SqlDbType.Int).Value = idnm
            objCommand.Parameters.Add("@slots", SqlDbType.VarChar).Value = If(slots, "")
            objCommand.ExecuteNonQuery()
            objTran.Commit()

            Console.Write("Both Records are written to the database!")

        Catch e As Exception

            ' Transaction Rollback

            objTran.Rollback()

            Console.WriteLine(e.ToString())

            Console.Write("Neither record is written to the database!")

            Throw

        Finally

            objConnection.Close()

        End Try
    End Function

    'webmethod to cancel the appointment
    <WebMethod()> 
    Public Function cancl(ByVal idn As Integer, ByVal slt As String) As DataSet
        ' Cancels a booking. The row for the day id and slot goes back to the free state, so
        ' apslots shows it again and profdisp and studisp no longer do.
        Dim objConnection As SqlConnection = New SqlConnection("server=dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb")

        Dim objCommand As SqlCommand = New SqlCommand()

        objConnection.Open()

        objCommand.Connection = objConnection

        Dim objTran As SqlTransaction

        objTran = objConnection.BeginTransaction()

        objCommand.Transaction = objTran

        Try

            ' Writes back exactly the NULL stid and single-space purpose that officehrs inserts. A
            ' cancelled slot then looks the same as one that was never booked.
            objCommand.CommandText = "UPDATE appnt1_appt SET stid = NULL, purpose = ' ' WHERE appid = @idn and slot = @slt"
            objCommand.Parameters.Add("@idn", SqlDbType.Int).Value = idn
            objCommand.Parameters.Add("@slt", SqlDbType.VarChar).Value = If(slt, "")
            objCommand.ExecuteNonQuery()

            objTran.Commit()

            Console.Write("Both Records are written to the database!")

        Catch e As Exception

            ' Transaction Rollback

            objTran.Rollback()

            Console.WriteLine(e.ToString())

            Console.Write("Neither record is written to the database!")

            Throw

        Finally

            objConnection.Close()

        End Try
    End Function

    'webmethod to display student appointments
    <WebMethod()> 
    Public Function studisp(ByVal idnms As Integer, ByVal adate As String) As DataSet
        ' Lists one student's appointments in one week: professor name, week start, slot and
        ' purpose.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        ' Three tables are joined. appt.appid = dates.daid ties each slot to its week row, and
        ' dates.pfid = profinfo.pid ties that week row to the professor. Example: student 42
        ' booked on day 7, day 7 belongs to professor 3 for week W. Then studisp(42, W) returns
        ' professor 3's name, W, the slot and the purpose.
        Dim sqlstr As String = "SELECT pfname,weebeg,slot,purpose FROM appnt1_appt x,appnt1_dates y,appnt1_profinfo z where x.stid = @idnms and y.weebeg = @adate and x.appid = y.daid and z.pid = y.pfid"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@idnms", SqlDbType.Int).Value = idnms
        SQLAdapter.SelectCommand.Parameters.Add("@adate", SqlDbType.VarChar).Value = If(adate, "")
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_appt")
        SQLConnection.Close()

        Return SQlDataset
    End Function

    'WebMethod for prof phone number for sms
    <WebMethod()> 
    Public Function pfsms(ByVal idnos As Integer) As String
        ' Returns the phone number (pfph) of the professor with the given pid, from the first
        ' matching row.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        Dim sqlstr As String = "SELECT pfph FROM appnt1_profinfo where pid = @idnos"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@idnos", SqlDbType.Int).Value = idnos
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_profinfo")
        SQLConnection.Close()
        ' The pid must exist. The first row is read without a row-count check, unlike the
        ' 0-returning lookups above.
        Dim dr As DataRow = SQlDataset.Tables("appnt1_profinfo").Rows(0)
        Dim ab As String = CType(dr("pfph"), String)

        Return ab
    End Function

    'WebMethod for stu phone number for sms
    <WebMethod()> 
    Public Function stsms(ByVal idns As Integer) As String
        ' Student version of pfsms. It reads stuph for the given sid, and that sid must exist
        ' because Rows(0) is read directly.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        Dim sqlstr As String = "SELECT stuph FROM appnt1_stuinfo where sid = @idns"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLAdapter.SelectCommand.Parameters.Add("@idns", SqlDbType.Int).Value = idns
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_stuinfo")
        SQLConnection.Close()
        Dim dr As DataRow = SQlDataset.Tables("appnt1_stuinfo").Rows(0)
        Dim ab As String = CType(dr("stuph"), String)

        Return ab
    End Function
    'WebMethod for the profs names
    <WebMethod()> 
    Public Function pfnm() As DataSet
        ' Returns every professor's display name, for example to fill a selection list. Those
        ' names are what profid expects as input.
        Dim SQLConnection As New SqlClient.SqlConnection
        Dim SQLAdapter As New SqlClient.SqlDataAdapter
        Dim SQLCommandBuilder As SqlClient.SqlCommandBuilder
        Dim SQlDataset As New DataSet
        ' There is no WHERE or ORDER BY. Every professor row is returned, in whatever order the
        ' database produces.
        Dim sqlstr As String = "SELECT pfname FROM appnt1_profinfo"
        Dim connstr As String = "server =dbserver.example; uid = <db-user>; pwd = <db-password>; database =deptdb"
        SQLConnection.ConnectionString = connstr
        SQLAdapter.SelectCommand = New SqlClient.SqlCommand(sqlstr, SQLConnection)
        SQLCommandBuilder = New SqlClient.SqlCommandBuilder(SQLAdapter)
        SQLAdapter.SelectCommand.Connection.Open()
        SQLAdapter.Fill(SQlDataset, "appnt1_profinfo")
        SQLConnection.Close()

        Return SQlDataset
    End Function
End Class
