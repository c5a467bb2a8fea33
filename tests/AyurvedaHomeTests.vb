Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Npgsql
Imports NUnit.Framework

''' <summary>
''' The home page and its page method, through the site as run.sh serves it, signed in as user UT of
''' hospital HT, on machines T1 to T3 that each test puts in the database itself.
''' </summary>
<TestFixture>
Public Class AyurvedaHomeTests
    ''' <summary>
    ''' The SITE_URL environment variable overrides the local address of the running site.
    ''' </summary>
    Private Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    ''' <summary>
    ''' Seeds the same database the site reads; CAS_DB overrides the default connection string.
    ''' </summary>
    Private Shared ReadOnly Db As String = If(Environment.GetEnvironmentVariable("CAS_DB"), "Host=127.0.0.1;Port=5432;Database=ayurveda;Username=ayurveda;Password=ayurveda")
    ' A day in the future, so that no result depends on the clock.
    Private Shared ReadOnly Day As Date = Date.Today.AddDays(100)
    ''' <summary>
    ''' A new client is made in SetUp and disposed in TearDown for each test. Its cookie container
    ''' keeps the session cookie from sign-in, so every later call runs as user UT.
    ''' </summary>
    Private client As HttpClient

    <SetUp>
    Public Sub SignInWithFreshMachines()
        ' In LIKE, '_' matches any one character, so every two-character code starting with T is
        ' cleared, not only T1 to T3. T3 is seeded with status 'I', not 'A'.
        Sql("DELETE FROM eq_booking WHERE eq_code LIKE 'T_'; DELETE FROM eq_block WHERE eq_code LIKE 'T_'; " &
            "DELETE FROM eq_schedule WHERE eq_code LIKE 'T_'; DELETE FROM eq_machine WHERE eq_code LIKE 'T_'; " &
            "DELETE FROM user_menu WHERE user_code = 'UT'; " &
            "INSERT INTO eq_machine VALUES ('T1', 'TEST BATH ONE', 'A'), ('T2', 'TEST BATH TWO', 'A'), ('T3', 'TEST BATH OLD', 'I')")
        ' With redirects off, a 302 comes back as it is instead of being followed; the stranger
        ' check relies on this.
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
        ' The sign-in handler stores the three values in the session and answers with a redirect.
        ' Only the session cookie it sets is needed, so the response is disposed unread.
        client.GetAsync(Site & "/SignIn.axd?UserCode=UT&UserName=Tester&HoCode=HT").Result.Dispose()
    End Sub

    <TearDown>
    Public Sub CloseClient()
        client.Dispose()
    End Sub

    Private Shared Sub Sql(ByVal text As String, ByVal ParamArray values() As Object)
        Using con As New NpgsqlConnection(Db)
            con.Open()
            Using cmd As New NpgsqlCommand(text, con)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                ' The text may hold several statements separated by semicolons, as SetUp's does.
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A schedule of the machine in hospital HT from today to after Day, from and to "HH:mm".
    ''' </summary>
    Private Shared Sub AddSchedule(ByVal machine As String, ByVal fromTime As String, ByVal toTime As String, ByVal slot As Integer, Optional ByVal breakFrom As String = Nothing, Optional ByVal breakTo As String = Nothing)
        ' The schedule runs from CURRENT_DATE to Day plus 10 days, so it covers Day. is_break is
        ' 'Y' only when breakFrom is given. CObj gives If a common type, so missing break times
        ' are stored as NULL.
        Sql("INSERT INTO eq_schedule (eq_code, ho_code, from_date, to_date, from_time, to_time, slot_duration, is_break, break_start, break_end) " &
            "VALUES (@p0, 'HT', CURRENT_DATE, @p1::date + 10, @p2::time, @p3::time, @p4, @p5, @p6::time, @p7::time)",
            machine, Day, fromTime, toTime, slot, If(breakFrom Is Nothing, "N", "Y"), If(breakFrom, CObj(DBNull.Value)), If(breakTo, CObj(DBNull.Value)))
    End Sub

    Private Shared Sub AddBooking(ByVal machine As String, ByVal fromTime As String, ByVal toTime As String, ByVal name As String, Optional ByVal cancel As String = "N", Optional ByVal confirm As String = "N", Optional ByVal patientNo As String = "P1")
        ' Books one slot on Day. A patientNo of Nothing stores a NULL pt_no.
        Sql("INSERT INTO eq_booking (eq_code, book_date, book_frmtime, book_totime, book_cancel, confirmapp, ptc_name, pt_no) " &
            "VALUES (@p0, @p1::date, @p2::time, @p3::time, @p4, @p5, @p6, @p7)",
            machine, Day, fromTime, toTime, cancel, confirm, name, If(patientNo, CObj(DBNull.Value)))
    End Sub

    Private Shared Sub AddBlock(ByVal machine As String, ByVal fromTime As String, ByVal toTime As String, ByVal remarks As String, Optional ByVal cancel As String = "N")
        ' Blocks one slot on Day; the block is live unless cancel is 'Y'.
        Sql("INSERT INTO eq_block (eq_code, block_date, eq_blockfromtime, eq_blocktotime, block_cancel, remarks) " &
            "VALUES (@p0, @p1::date, @p2::time, @p3::time, @p4, @p5)", machine, Day, fromTime, toTime, cancel, remarks)
    End Sub

    ''' <summary>
    ''' Calls the page method as the page's script does; Nothing when it answers null.
    ''' </summary>
    Private Function Schedule(ByVal machines As String, Optional ByVal page As String = "0", Optional ByVal displayCount As String = "7", Optional ByVal dateText As String = Nothing) As Dictionary(Of String, Object)
        Dim json As New JavaScriptSerializer
        ' Page is zero-based: page "1" with one column per page shows the second listed machine.
        ' Date defaults to Day in dd/MM/yyyy form.
        Dim paramData As New Dictionary(Of String, String) From {
            {"Date", If(dateText, Day.ToString("dd/MM/yyyy"))}, {"Machines", machines}, {"Page", page}, {"DisplayCount", displayCount}}
        ' Wraps the values in a paramData object, the argument the page method takes.
        Dim body As New StringContent(json.Serialize(New Dictionary(Of String, Object) From {{"paramData", paramData}}), Text.Encoding.UTF8, "application/json")
        Using answer As HttpResponseMessage = client.PostAsync(Site & "/Ayurveda/AyurvedaHome.aspx/FillMachineSchedule_New", body).Result
            Assert.That(answer.StatusCode, [Is].EqualTo(HttpStatusCode.OK))
            ' ASP.NET AJAX page methods wrap their result in a "d" property. Here it holds
            ' MainData and RightData, or null.
            Return json.Deserialize(Of Dictionary(Of String, Object))(answer.Content.ReadAsStringAsync().Result)("d")
        End Using
    End Function

    ''' <summary>
    ''' The slot cell that starts at "HH:mm" in MainData.
    ''' </summary>
    Private Shared Function Slot(ByVal mainData As String, ByVal time As String) As String
        ' Matches an opening div whose data-slot starts with the time and a '-', plus the rest of
        ' that line. The result is empty when no cell starts at that time, as for slots inside a
        ' long booking or a break.
        Return Regex.Match(mainData, "<div [^>]*data-slot='" & time & "-[^>]*>[^\n]*").Value
    End Function

    <Test>
    Public Sub HomePage_ListsActiveMachines_AndSendsStrangersToSignIn()
        Dim page As String = client.GetStringAsync(Site & "/Ayurveda/AyurvedaHome.aspx").Result
        StringAssert.Contains("TEST BATH ONE", page)
        StringAssert.Contains("value=""T2""", page)
        StringAssert.DoesNotContain("TEST BATH OLD", page)
        ' The select-all box must come up checked.
        StringAssert.IsMatch("id=""[^""]*chkSelectAllMachines""[^>]*checked=""checked""", page)
        Dim active As Integer = Regex.Matches(page, "class=""chkMachine Selectable""").Count
        ' The count is taken from the page itself, so machines other than the test ones are
        ' counted too.
        StringAssert.IsMatch("<select[^>]*id=""cmbNoMachines""[\s\S]*?<option selected=""selected"" value=""" & active & """>", page)

        Using stranger As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
            Using answer As HttpResponseMessage = stranger.GetAsync(Site & "/Ayurveda/AyurvedaHome.aspx").Result
                ' GenFunction.CheckSession sends a client with no session to SignInUrl as a 302.
                Assert.That(answer.StatusCode, [Is].EqualTo(HttpStatusCode.Found))
                StringAssert.EndsWith("/SignIn.axd", answer.Headers.Location.ToString())
            End Using
        End Using
    End Sub

    <Test>
    Public Sub DaySchedule_DrawsAColumnPerMachineWithItsSlots()
        ' One hour in 15-minute slots gives four cells per machine: 09:00, 09:15, 09:30 and 09:45.
        AddSchedule("T1", "09:00", "10:00", 15)
        AddSchedule("T2", "09:00", "10:00", 15)
        AddBooking("T1", "09:15", "09:30", "ASHA")
        AddBlock("T2", "09:30", "09:45", "REPAIR")

        Dim main As String = Schedule(",T1,T2")("MainData")
        ' The headers show the machine names in title case, so TEST BATH ONE becomes Test Bath
        ' One.
        Assert.That(Regex.Matches(main, "class='DoctorHead'>Test Bath (One|Two)<").Count, [Is].EqualTo(2))
        StringAssert.Contains("data-mode='F'", Slot(main, "09:00"))
        StringAssert.Contains("data-mode='AS'", Slot(main, "09:15"))
        StringAssert.Contains("Asha", Slot(main, "09:15"))
        StringAssert.IsMatch("data-mode='B'[^>]*data-ecod='T2'", main)
        ' All four T2 cells, including the blocked one, carry data-ecod='T2'.
        Assert.That(Regex.Matches(main, "data-ecod='T2'").Count, [Is].EqualTo(4))
    End Sub

    <Test>
    Public Sub AppointmentSummary_CountsBookingsByState()
        AddSchedule("T1", "09:00", "12:00", 15)
        AddBooking("T1", "09:00", "09:15", "KNOWN")
        AddBooking("T1", "09:15", "09:30", "CANCELLED", cancel:="Y", patientNo:=Nothing)
        AddBooking("T1", "09:30", "09:45", "CONFIRMED", confirm:="Y")
        ' Two bookings have a NULL pt_no, yet the expected New Patients count is 1.
        AddBooking("T1", "09:45", "10:00", "NEW", patientNo:=Nothing)

        Dim summary As String = Schedule(",T1")("RightData")
        ' Takes the number inside each 'Values' element in page order and joins them with commas.
        Dim counts As String = String.Join(",", From m As Match In Regex.Matches(summary, "class='Values'[^>]*>(\d+)<") Select m.Groups(1).Value)
        ' Appointments, Total, New Patients, Confirmed, Cancelled.
        Assert.That(counts, [Is].EqualTo("3,4,1,1,1"))
    End Sub

    <Test>
    Public Sub SlotContents_BlocksCancellationsSpansAndBreaks()
        ' Ten 15-minute slots from 09:00 to 11:30, with a break from 11:00 to 11:15.
        AddSchedule("T1", "09:00", "11:30", 15, "11:00", "11:15")
        AddBlock("T1", "09:00", "09:15", "SERVICE")
        ' A live block and a booking share 09:00. The block is drawn, and the booking's name
        ' appears nowhere.
        AddBooking("T1", "09:00", "09:15", "HIDDEN")
        AddBlock("T1", "09:15", "09:30", "OLD", cancel:="Y")
        ' A cancelled block and a cancelled booking each leave their slot free.
        AddBooking("T1", "09:30", "09:45", "GONE", cancel:="Y")
        AddBooking("T1", "10:00", "10:45", "LONG")

        Dim main As String = Schedule(",T1")("MainData")
        StringAssert.Contains("data-mode='B'", Slot(main, "09:00"))
        StringAssert.Contains("Service", Slot(main, "09:00"))
        StringAssert.DoesNotContain("Hidden", main)
        StringAssert.Contains("data-mode='F'", Slot(main, "09:15"))
        StringAssert.Contains("data-mode='F'", Slot(main, "09:30"))
        StringAssert.Contains("height:67px", Slot(main, "10:00"))
        ' The 10:00 to 10:45 booking spans three slots, so one tall cell replaces the 10:15 and
        ' 10:30 cells. The next cell starts at 10:45.
        Assert.That(Slot(main, "10:15"), [Is].Empty)
        StringAssert.Contains("data-mode='F'", Slot(main, "10:45"))
        StringAssert.Contains("<div class='blue WCPer' >11:00 - Break</div>", main)
        ' The break is drawn as a labelled row, not as a slot cell.
        Assert.That(Slot(main, "11:00"), [Is].Empty)
    End Sub

    <Test>
    Public Sub Rights_ListOnlyMenusGrantedExactlyOnce_InFixedOrder()
        AddSchedule("T1", "09:00", "09:15", 15)
        ' Rows for module XX and hospital H2 fall outside GetUserMenuData's filter, and EDITAPP is
        ' granted twice. By the test's name, neither kind appears in the rights.
        Sql("INSERT INTO user_menu VALUES ('HT', 'UT', 'AV', 'S', 'UNBLOCKAPP'), ('HT', 'UT', 'AV', 'S', 'EDITAPP'), " &
            "('HT', 'UT', 'AV', 'S', 'EDITAPP'), ('HT', 'UT', 'AV', 'S', 'CREATEAPP'), ('HT', 'UT', 'AV', 'S', 'APPARRIVAL'), " &
            "('HT', 'UT', 'XX', 'S', 'VIEWAPP'), ('H2', 'UT', 'AV', 'S', 'CANCELAPP')")

        ' The codes come in a fixed order with a trailing comma, whatever order the rows were
        ' inserted in.
        StringAssert.Contains("data-rights='A,AR,U,'", Schedule(",T1")("MainData"))
    End Sub

    <Test>
    Public Sub Paging_ByColumn_WithSchedulesOfOneMachineStacked()
        AddSchedule("T1", "09:00", "09:30", 15)
        AddSchedule("T2", "09:00", "09:30", 15)
        AddSchedule("T3", "09:00", "09:30", 15)
        Dim main As String = Schedule(",T1,T2,T3", page:="1", displayCount:="1")("MainData")
        StringAssert.Contains("data-ecod='T2'", main)
        ' Only the column for page 1 is drawn.
        StringAssert.DoesNotMatch("data-ecod='T[13]'", main)
        StringAssert.Contains("id='txtPageCount' value='2'", main)

        AddSchedule("T1", "14:00", "14:30", 15)
        ' A second T1 schedule stacks in T1's column, so two machines still give two headers.
        main = Schedule(",T1,T2", displayCount:="2")("MainData")
        Assert.That(Regex.Matches(main, "class='DoctorHead'").Count, [Is].EqualTo(2))
        ' [^H] keeps each gap from crossing a DoctorHead, so 09:15, Next Schedule and 14:00 must
        ' all fall in T1's column, before any T2 cell.
        StringAssert.IsMatch("09:15[^H]*Next Schedule[^H]*14:00[\s\S]*data-ecod='T2'", main)
    End Sub

    <Test>
    Public Sub ErrorPaths_DateFallsBackToToday_BadPageFails_NoScheduleIsNull()
        AddSchedule("T1", "09:00", "09:15", 15)
        Dim today As String = Date.Today.ToString("dd/MM/yyyy")
        StringAssert.Contains("data-date='" & today & "'", Schedule(",T1", dateText:="")("MainData"))
        ' Both an empty date and the impossible 31/02/2030 fall back to today.
        StringAssert.Contains("data-date='" & today & "'", Schedule(",T1", dateText:="31/02/2030")("MainData"))

        Dim failed As Dictionary(Of String, Object) = Schedule(",T1", page:="x")
        ' A page that is not a number makes both parts come back as the failure text.
        Assert.That(failed("MainData"), [Is].EqualTo("Failed To Display Data"))
        Assert.That(failed("RightData"), [Is].EqualTo("Failed To Display Data"))

        ' T2 has no schedule in this test, so the method answers null and Schedule returns
        ' Nothing.
        Assert.That(Schedule(",T2"), [Is].Null)
    End Sub

End Class
