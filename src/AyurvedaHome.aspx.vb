' Renders one day's appointment board for a set of machines as HTML. On first load the page checks
' the session and binds the machine list; after that, client script calls the shared web method
' with a date, a comma-separated machine list, a page index and a page size. It gets back a
' dictionary holding the slot grid markup and an appointment summary. The web method merges three
' one-day tables (schedules, bookings and slot blocks) with the user's menu rights and walks each
' machine's schedule rows slot by slot. It marks every slot as blocked, break, booked or free
' through CSS classes and data- attributes. FillAppSummary is shared by both rendering paths; the
' doctor-based FillMachineSchedule writes its markup straight to the response and draws only
' blocked slots.
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Globalization

Partial Class AV_AyurvedaHome
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Setup runs only on the first request; on postbacks the grid and the checkbox keep their
    ''' posted or view-state values. The session check runs before the machine query.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Not IsPostBack) Then
            Dim Gen As New GenFunction
            Gen.CheckSession()
            FillMachines()
            ' The select-all box is ticked only here, after binding, so later postbacks keep
            ' whatever state the user left it in.
            chkSelectAllMachines.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Binds the machine grid and stores the number of machines in cmbNoMachines. With zero rows
    ''' the grid binds empty and cmbNoMachines keeps the value it already had.
    ''' </summary>
    Private Sub FillMachines()
        Dim objCssdBLL As New Domain.CssdBLL
        Dim dt As New DataTable
        dt = objCssdBLL.GetMachines("A", "")
        grdMachines.DataSource = dt
        grdMachines.DataBind()
        If dt.Rows.Count > 0 Then
            cmbNoMachines.Value = dt.Rows.Count
        End If
    End Sub

    ''' <summary>
    ''' Builds the slot grid for one day and one page of machines. paramData must carry the keys
    ''' Date, Machines, Page and DisplayCount. A missing key raises inside the Try and ends in the
    ''' failure dictionary. The method returns Nothing when no schedule exists for the day;
    ''' otherwise MainData holds the column markup and RightData holds the appointment summary.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function FillMachineSchedule_New(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objAyurvedaBLL As New Domain.AyurvedaBLL
        Dim objCssdBLL As New CssdBLL
        Dim objGen As New GenFunction
        Dim dtSch As New DataTable
        Dim dtApp As New DataTable
        Dim dtAppBlock As New DataTable
        Dim strBuilder As New Text.StringBuilder
        Dim strAppSummary As New Text.StringBuilder
        Dim rowsPatientApps() As DataRow
        Dim rowsAppSlotBlock() As DataRow
        Dim sDate As Date
        Dim nCurrentPage As Integer = 0
        Dim nDisplayCount As Integer = 0
        Dim SchSlotsBooked As Integer = 0
        Dim BookSlot As Integer = 0
        Dim DispBookSlot As Integer = 0
        Dim SchTotalSlot As Integer = 0
        Dim dateFormat As System.IFormatProvider
        Dim ClassExtraStr As String = ""
        Dim ClassStr As String
        Dim dTokenNo As Integer = 0
        Dim MCodeStr As String = ""
        Dim objMenu As New MenuBLL
        Dim dtMenuRights As New DataTable
        Dim AllMachStr As String = ""
        ' Pixel height of one slot row. Entries spanning several slots stretch to this height
        ' times their slot count, minus a margin.
        Dim slotHeight As Integer = 27
        ' Number of slots covered by the last drawn entry. The next time slot moves forward by
        ' this many durations, so a booked or blocked span is not drawn again slot by slot.
        Dim slotTokenCount As Integer = 1
        Dim IsAvailSchBook As Boolean = False
        ' An en-GB format is used so that the dd/MM/yyyy string built for each slot is read
        ' day-first, whatever the server culture is.
        dateFormat = System.Globalization.CultureInfo.CreateSpecificCulture("en-GB").DateTimeFormat
        Try
            objGen.CheckSession()
            ' An empty Date, or one that does not parse as dd/MM/yyyy, falls back to today.
            If paramData("Date") = "" Then
                sDate = Date.Today
            Else
                If objGen.ConvertToDate(paramData("Date"), sDate, "dd/MM/yyyy") = False Then
                    sDate = Date.Today
                End If
            End If
            ' All three tables cover only the single day sDate, because the same date is passed as
            ' both start and end.
            dtSch = objCssdBLL.GetScheduleForMachine(paramData("Machines"), sDate, sDate, HttpContext.Current.Session("HoCode"))
            dtApp = objAyurvedaBLL.GetAppointmentForMachine(paramData("Machines"), sDate, sDate)
            dtAppBlock = objAyurvedaBLL.GetAppSlotBlockingForMachine(paramData("Machines"), sDate, sDate)

            ' The current user's menu rows for the AV module decide which action codes every slot
            ' carries in data-rights.
            dtMenuRights = objMenu.GetUserMenuData(HttpContext.Current.Session("HoCode"), HttpContext.Current.Session("UserCode"), HttpContext.Current.Session("UserName"), "AV", "S", "")

            ' strRights collects one code per granted action, each followed by a comma. For
            ' example, create and view rights give 'A,V,'.
            Dim strRights As String = ""

            Dim cntRights As Integer = 0
            ' A right counts only when exactly one menu row matches; no match and duplicate
            ' matches both leave the code out.
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='CREATEAPP'").Count
            If cntRights = 1 Then
                strRights += "A,"
            End If
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='EDITAPP'").Count
            If cntRights = 1 Then
                strRights += "E,"
            End If
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='VIEWAPP'").Count
            If cntRights = 1 Then
                strRights += "V,"
            End If
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='CANCELAPP'").Count
            If cntRights = 1 Then
                strRights += "CA,"
            End If
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='PRINTAPPSLIP'").Count
            If cntRights = 1 Then
                strRights += "PR,"
            End If
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='APPARRIVAL'").Count
            If cntRights = 1 Then
                strRights += "AR,"
            End If
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='APPCCP'").Count
            If cntRights = 1 Then
                strRights += "CCP,"
            End If
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='BLOCKAPP'").Count
            If cntRights = 1 Then
                strRights += "B,"
            End If
            cntRights = dtMenuRights.Select("[CMENU_UNIQUEID]='UNBLOCKAPP'").Count
            If cntRights = 1 Then
                strRights += "U,"
            End If

            ' With no schedule for the day the method returns Nothing rather than a dictionary, so
            ' callers must handle a null result.
            If dtSch.Rows.Count = 0 Then
                Return Nothing
            End If

            ' Counts machines, not schedule rows, so column width and the page count below follow
            ' the columns drawn.
            SchTotalSlot = dtSch.DefaultView.ToTable(True, "MachineCode").Rows.Count
            ' Page and DisplayCount arrive as strings and are converted implicitly. A non-numeric
            ' value throws and ends in the failure response.
            nCurrentPage = paramData("Page")
            nDisplayCount = paramData("DisplayCount")
            Dim MachArr() As String = paramData("Machines").Split(",")
            Dim lastDocCode As String = ""
            Dim LastDocSlot As Integer = 0
            Dim machCount As Integer = 0
            Dim slotIndex As Integer = 0
            Dim machSchedules() As DataRow
            Dim TimeSlot As Date
            ' Reading starts at index 1, so the first comma-separated entry is never drawn. For
            ' example, ',M1,M2' draws M1 and M2.
            For cnt As Integer = 1 To MachArr.Length - 1

                ' machCount tells whether this machine has several schedule rows that must share
                ' one column.
                machCount = dtSch.Select("Machinecode='" & MachArr(cnt) & "'").Count
                lastDocCode = ""
                LastDocSlot = 0
                machSchedules = dtSch.Select("Machinecode='" & MachArr(cnt) & "'")
                For Each rowSchedule As DataRow In machSchedules
                    ' SchSlotsBooked is the running column number across all machines. The paging
                    ' test below compares it with the requested page.
                    SchSlotsBooked += 1

                    ' Each further schedule row of the same machine undoes the increment. Those rows
                    ' stack in one column under a "Next Schedule" separator instead of taking a new
                    ' column number.
                    If lastDocCode <> "" And machCount > 1 Then
                        SchSlotsBooked = SchSlotsBooked - 1
                    End If

                    ' A column is visible when its number lies from page*size+1 through
                    ' page*size+size. For example, page 1 with size 7 shows columns 8 to 14.
                    If SchSlotsBooked >= nCurrentPage * nDisplayCount + 1 And SchSlotsBooked < (nCurrentPage * nDisplayCount + 1) + nDisplayCount Then

                        DispBookSlot = IIf(SchTotalSlot < nDisplayCount, SchTotalSlot, nDisplayCount)
                        TimeSlot = rowSchedule("FromTime")
                        ' A machine's first row, or its only row, opens the column and its header.
                        ' Later rows of a machine with several schedules only add a separator
                        ' inside the same column.
                        If lastDocCode = "" Or machCount = 1 Then
                            ' Column width is 100 divided by the smaller of the machine count and
                            ' the page size, truncated: 3 machines give 33%.
                            strBuilder.Append("<div class='divDocOuter' style='width:" & IIf(SchTotalSlot < nDisplayCount, Int(100 / SchTotalSlot), Int(100 / nDisplayCount)) & "%'>")
                            strBuilder.AppendLine("<div title='" & HttpUtility.HtmlEncode(StrConv(rowSchedule("MachineName"), VbStrConv.ProperCase)) & "' class='DoctorHead'>" & HttpUtility.HtmlEncode(StrConv(rowSchedule("MachineName"), VbStrConv.ProperCase)) & "</div>")
                            ' The DocDiv id uses the column number, so ids differ between columns
                            ' on the page.
                            strBuilder.AppendLine("    <div class='DocDiv' id='DocDiv" & SchSlotsBooked & "'>")
                            lastDocCode = rowSchedule("Machinecode")

                        Else
                            strBuilder.AppendLine("    <div class='blue WCPer'> Next Schedule </div>")
                        End If
                        ' The schedule's slot count is its length in minutes divided by
                        ' SlotDuation, stored as a whole number. For example, 09:00 to 11:00 in
                        ' 15-minute slots gives 8.
                        BookSlot = DateDiff(DateInterval.Minute, rowSchedule("FromTime"), rowSchedule("ToTime"))

                        BookSlot = BookSlot / rowSchedule("SlotDuation")
                        ' The loop's upper bound is read once when the loop starts. Reusing
                        ' BookSlot for booking spans inside the body does not change the number of
                        ' iterations; the ToTime check ends the loop once jumps over multi-slot
                        ' entries pass the schedule end.
                        For Count As Integer = 0 To BookSlot - 1
                            If Count <> 0 Then
                                ' Moves on by the span of the entry just drawn. After a 45-minute
                                ' booking in 15-minute slots, slotTokenCount is 3, so 09:00 is
                                ' followed by 09:45.
                                TimeSlot = TimeSlot.AddMinutes(rowSchedule("SlotDuation") * slotTokenCount)
                            End If
                            If TimeSlot >= rowSchedule("ToTime") Then
                                Exit For

                            End If
                            ' The counter is shared by every column, so token numbers continue
                            ' from one machine and schedule to the next.
                            dTokenNo += 1 'Running Token Number
                            ' Rebuilds the slot as a full date-time on the selected day, so dt and
                            ' dtTmp carry sDate rather than the date stored with TimeSlot. dtTmp
                            ' is the end of this one slot.
                            Dim tempDate As String = String.Format("{0} {1}", Format(sDate, "dd/MM/yyyy"), TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture))
                            Dim dt As DateTime = Convert.ToDateTime(tempDate, dateFormat)
                            Dim dtTmp As DateTime = dt.AddMinutes(rowSchedule("SlotDuation"))
                            MCodeStr = "[EQ_CODE]='" & rowSchedule("MachineCode").ToString & "' and "
                            ' Times are compared as HHmm integers. A 09:00 to 09:15 slot gives 900
                            ' and 915 and matches an entry only when it lies wholly inside that
                            ' entry's from and to values.
                            MCodeStr += Val(dt.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                            MCodeStr += Val(dtTmp.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] and "
                            MCodeStr += "[BLOCK_CANCEL]='N'"
                            ' Active blocks are tested before breaks and bookings, so a block
                            ' hides any booking at the same time.
                            rowsAppSlotBlock = dtAppBlock.Select(MCodeStr)
                            If rowsAppSlotBlock.Count > 0 Then
                                IsAvailSchBook = True
                                ' The block's span in slots drives its height, the jump to the
                                ' next slot and the token advance. With 15-minute slots, a 09:00
                                ' to 09:45 block gives 3.
                                BookSlot = DateDiff(DateInterval.Minute, rowsAppSlotBlock(0)("EQ_BLOCKFROMTIME"), rowsAppSlotBlock(0)("EQ_BLOCKTOTIME"))

                                BookSlot = BookSlot / rowSchedule("SlotDuation")

                                slotTokenCount = BookSlot
                                Dim BookString As String = ""
                                Dim BlockRemarks As String = rowsAppSlotBlock(0)("REMARKS").ToString

                                ' Mode B marks a block. The data- attributes carry the date,
                                ' machine, block number, slot start and duration, token and rights
                                ' for the client markup.
                                ClassExtraStr += " data-mode='B'"
                                ClassExtraStr += " data-date='" & objGen.GetDateString(sDate, "dd/MM/yyyy") & "'"
                                ClassExtraStr += " data-ecod='" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "'"
                                ClassExtraStr += " data-doc='" & HttpUtility.HtmlEncode(StrConv(rowSchedule("MachineName"), VbStrConv.ProperCase)) & "'"
                                ClassExtraStr += " data-app='" & rowsAppSlotBlock(0)("EQ_BLOCK_NO").ToString & "'"

                                ' data-slot joins the start time and the duration, for example
                                ' '09:00-15'.
                                ClassExtraStr += " data-slot='" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & rowSchedule("SlotDuation").ToString & "'"
                                ClassExtraStr += " data-token='" & dTokenNo & "'"
                                ClassExtraStr += " data-rights='" & strRights & "'"
                                If BookSlot > 1 Then
                                    ' The height grows with the span: 3 slots give 27*3-14 = 67
                                    ' pixels.
                                    ClassExtraStr += " style='height:" & slotHeight * BookSlot - 14 & "px;'"
                                End If
                                ClassStr = "appblock WCPer "

                                Dim dtAppTime As Date
                                ' UnBlockEvent is added while the block's end time on the selected
                                ' day, plus one slot duration, is now or later.
                                If DateTime.TryParseExact(sDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & CDate(rowsAppSlotBlock(0)("EQ_BLOCKTOTIME")).ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dtAppTime) Then
                                    dtAppTime = dtAppTime.AddMinutes(rowSchedule("SlotDuation"))
                                    If DateTime.Compare(dtAppTime, Date.Now) >= 0 Then
                                        ClassStr += " UnBlockEvent"
                                    End If
                                End If

                                ' The element id combines the running slotIndex with the encoded
                                ' machine code.
                                strBuilder.AppendLine("<div id='Blk" & slotIndex & "_" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "' " & ClassExtraStr & " class='" & ClassStr & "'  >" & BookString & "<span class='AppTime'>" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(StrConv(BlockRemarks, VbStrConv.ProperCase)) & " ")
                                strBuilder.AppendLine("</div>")
                                If BookSlot > 1 Then
                                    ' A multi-slot entry adds the slots it covers after its
                                    ' first: a 3-slot booking given token 5 makes the next slot
                                    ' token 8.
                                    dTokenNo += (BookSlot - 1)
                                End If

                                ' ClassExtraStr is cleared after use because every branch appends
                                ' to it with +=.
                                ClassExtraStr = ""

                            Else
                                ' Breaks apply only to schedules flagged ISBREAK = 'Y', and only
                                ' to slots starting at or after BreakStartTime and before
                                ' BreakEndTime.
                                If rowSchedule("ISBREAK") = "Y" Then
                                    If TimeSlot >= rowSchedule("BreakStartTime") And TimeSlot < rowSchedule("BreakEndTime") Then
                                        IsAvailSchBook = True
                                        BookSlot = DateDiff(DateInterval.Minute, rowSchedule("BreakStartTime"), rowSchedule("BreakEndTime"))

                                        ' A break shorter than one slot would give 0. Raising it
                                        ' to 1 keeps slotTokenCount above zero, so TimeSlot still
                                        ' moves forward.
                                        BookSlot = BookSlot / rowSchedule("SlotDuation")
                                        If BookSlot = 0 Then BookSlot = 1
                                        slotTokenCount = BookSlot
                                        ' Unlike bookings, a break advances the token before its
                                        ' row is written and carries no data-token attribute.
                                        If BookSlot > 1 Then
                                            dTokenNo += (BookSlot - 1)
                                        End If
                                        ClassExtraStr = ""
                                        If BookSlot > 1 Then
                                            ' Break height subtracts 12 rather than 14, so 2 slots
                                            ' give 42 pixels.
                                            ClassExtraStr = " style='height:" & slotHeight * BookSlot - 12 & "px;'"
                                        End If
                                        strBuilder.AppendLine("<div class='blue WCPer' " & ClassExtraStr & ">" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & " - Break</div>")

                                    Else
                                        ' Outside the break window, the slot is looked up among
                                        ' non-cancelled bookings with the same containment test
                                        ' used for blocks.
                                        MCodeStr = "[EQ_CODE]='" & rowSchedule("MachineCode").ToString & "' and "
                                        MCodeStr += Val(dt.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                        MCodeStr += Val(dtTmp.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo]  "
                                        MCodeStr += " and [BOOK_CANCEL]='N'"
                                        rowsPatientApps = dtApp.Select(MCodeStr)
                                        If rowsPatientApps.Count > 0 Then
                                            IsAvailSchBook = True
                                            ' The booking's span in slots comes from BOOK_FRMTIME
                                            ' and BOOK_TOTIME, in the same way as the block span.
                                            BookSlot = DateDiff(DateInterval.Minute, rowsPatientApps(0)("BOOK_FRMTIME"), rowsPatientApps(0)("BOOK_TOTIME"))

                                            BookSlot = BookSlot / rowSchedule("SlotDuation")

                                            slotTokenCount = BookSlot
                                            Dim BookString As String = ""

                                            ' Icons lead the label: confirmed when CONFIRMAPP is
                                            ' 'Y', arrived when PTC_MARK is not null, and
                                            ' emergency when EMERGENCY_MARK is 'Y'.
                                            If rowsPatientApps(0)("CONFIRMAPP") = "Y" Then
                                                BookString = "<img src='../img/confirm.png' border='0'  class='Confirmed' />"
                                            End If
                                            Dim BlockRemarks As String = rowsPatientApps(0)("PTC_NAME").ToString
                                            ' Mode AS marks a booked slot. data-app holds the
                                            ' booking's BK_SLNO and data-arrived the PTC_MARK
                                            ' value.
                                            ClassExtraStr += " data-mode='AS'"
                                            ClassExtraStr += " data-date='" & objGen.GetDateString(sDate, "dd/MM/yyyy") & "'"
                                            ClassExtraStr += " data-ecod='" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "'"
                                            ClassExtraStr += " data-doc='" & HttpUtility.HtmlEncode(StrConv(rowSchedule("MachineName"), VbStrConv.ProperCase)) & "'"
                                            ClassExtraStr += " data-app='" & rowsPatientApps(0)("BK_SLNO").ToString & "'"
                                            ClassExtraStr += " data-slot='" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & rowSchedule("SlotDuation").ToString & "'"
                                            ClassExtraStr += " data-token='" & dTokenNo & "'"
                                            ClassExtraStr += " data-arrived='" & rowsPatientApps(0)("PTC_MARK") & "'"
                                            ClassExtraStr += " data-rights='" & strRights & "'"

                                            If Not (IsDBNull(rowsPatientApps(0)("PTC_MARK"))) Then
                                                BookString += "<img src='../img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' >"
                                            End If
                                            If rowsPatientApps(0)("EMERGENCY_MARK") = "Y" Then
                                                BookString += "<img src='../img/emergency.png' border='0'   />"
                                            End If

                                            If BookSlot > 1 Then
                                                ClassExtraStr += " style='height:" & slotHeight * BookSlot - 14 & "px;'"
                                            End If
                                            ' Bookings on a day after today get the FutureApp
                                            ' class. The matching branch for schedules without
                                            ' breaks does not add it.
                                            If Date.Compare(sDate, Date.Now.Date()) > 0 Then
                                                ClassStr = "AppEditSlot app WCPer" & " FutureApp"
                                            Else
                                                ClassStr = "AppEditSlot app WCPer "
                                            End If

                                            Dim dtAppTime As Date
                                            ' EditEvent is added while the slot's end (its start
                                            ' on the selected day plus one duration) is now or
                                            ' later.
                                            If DateTime.TryParseExact(sDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & TimeSlot.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dtAppTime) Then
                                                dtAppTime = dtAppTime.AddMinutes(rowSchedule("SlotDuation"))
                                                If DateTime.Compare(dtAppTime, Date.Now) >= 0 Then
                                                    ClassStr += " EditEvent"
                                                End If
                                            End If
                                            Dim strNoOfPatients As String = ""
                                            ' A booking with an IP_NO gets an IP marker after the
                                            ' patient name.
                                            If Not (IsDBNull(rowsPatientApps(0)("IP_NO"))) Then
                                                strNoOfPatients = "---- <div class='IOButtonLeft'>IP</div>"
                                            End If

                                            strBuilder.AppendLine("<div id='AppNewSlot" & slotIndex & "_" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "' " & ClassExtraStr & " class='" & ClassStr & "'  >" & BookString & "<span class='AppTime'>" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(StrConv(BlockRemarks, VbStrConv.ProperCase)) & strNoOfPatients & " ")
                                            strBuilder.AppendLine("</div>")
                                            If BookSlot > 1 Then
                                                dTokenNo += (BookSlot - 1)
                                            End If
                                            ClassExtraStr = ""

                                        Else
                                            ' No block, break or booking covers this slot, so it
                                            ' is drawn as free.
                                            IsAvailSchBook = False

                                            If Date.Compare(sDate, Date.Now.Date()) > 0 Then
                                                ClassStr = "AppNewSlot gray WCPer FutureApp"

                                            Else
                                                ClassStr = "AppNewSlot gray WCPer"

                                            End If

                                            ' Mode F marks a free slot. It has no data-app because
                                            ' nothing is booked there.
                                            ClassExtraStr = ClassExtraStr + " data-mode='F'"
                                            ClassExtraStr = ClassExtraStr + " data-date='" & objGen.GetDateString(sDate, "dd/MM/yyyy") & "'"
                                            ClassExtraStr = ClassExtraStr + " data-ecod='" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "'"
                                            ClassExtraStr = ClassExtraStr + " data-doc='" & HttpUtility.HtmlEncode(StrConv(rowSchedule("MachineName"), VbStrConv.ProperCase)) & "'"
                                            ClassExtraStr = ClassExtraStr + " data-slot='" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & rowSchedule("SlotDuation").ToString & "'"
                                            ClassExtraStr = ClassExtraStr + " data-token='" & dTokenNo & "'"
                                            ClassExtraStr = ClassExtraStr + " data-rights='" & strRights & "'"

                                            Dim dtAppTime As Date
                                            ' A free slot gets NewEvent only when its start, with
                                            ' no duration added, is now or later. A slot that has
                                            ' already begun gets no NewEvent.
                                            If DateTime.TryParseExact(sDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & TimeSlot.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dtAppTime) Then
                                                If DateTime.Compare(dtAppTime, Date.Now()) >= 0 Then
                                                    ClassStr += " NewEvent"
                                                End If
                                            End If
                                            strBuilder.AppendLine("<div id='AppNewSlot" & slotIndex & "_" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "' " & ClassExtraStr & " class='" & ClassStr & "'  >" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture))
                                            strBuilder.AppendLine("</div>")
                                            ' Resets the span so the next slot follows after one
                                            ' duration.
                                            slotTokenCount = 1
                                        End If
                                    End If
                                Else
                                    ' Schedules without breaks use the same booking and free-slot
                                    ' markup as the break path, except that neither class string
                                    ' gets FutureApp.
                                    MCodeStr = "[EQ_CODE]='" & rowSchedule("MachineCode").ToString & "' and "
                                    MCodeStr += Val(dt.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                    MCodeStr += Val(dtTmp.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo]  "
                                    MCodeStr += " and [BOOK_CANCEL]='N'"
                                    rowsPatientApps = dtApp.Select(MCodeStr)
                                    If rowsPatientApps.Count > 0 Then
                                        IsAvailSchBook = True
                                        BookSlot = DateDiff(DateInterval.Minute, rowsPatientApps(0)("BOOK_FRMTIME"), rowsPatientApps(0)("BOOK_TOTIME"))

                                        BookSlot = BookSlot / rowSchedule("SlotDuation")

                                        slotTokenCount = BookSlot
                                        Dim BookString As String = ""

                                        If rowsPatientApps(0)("CONFIRMAPP") = "Y" Then
                                            BookString = "<img src='../img/confirm.png' border='0'  class='Confirmed' />"
                                        End If
                                        Dim BlockRemarks As String = rowsPatientApps(0)("PTC_NAME").ToString
                                        ClassExtraStr += " data-mode='AS'"
                                        ClassExtraStr += " data-date='" & objGen.GetDateString(sDate, "dd/MM/yyyy") & "'"
                                        ClassExtraStr += " data-ecod='" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "'"
                                        ClassExtraStr += " data-doc='" & HttpUtility.HtmlEncode(StrConv(rowSchedule("MachineName"), VbStrConv.ProperCase)) & "'"
                                        ClassExtraStr += " data-app='" & rowsPatientApps(0)("BK_SLNO").ToString & "'"
                                        ClassExtraStr += " data-slot='" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & rowSchedule("SlotDuation").ToString & "'"
                                        ClassExtraStr += " data-token='" & dTokenNo & "'"
                                        ClassExtraStr += " data-arrived='" & rowsPatientApps(0)("PTC_MARK") & "'"
                                        ClassExtraStr += " data-rights='" & strRights & "'"

                                        If Not (IsDBNull(rowsPatientApps(0)("PTC_MARK"))) Then
                                            BookString += "<img src='../img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' >"
                                        End If
                                        If rowsPatientApps(0)("EMERGENCY_MARK") = "Y" Then
                                            BookString += "<img src='../img/emergency.png' border='0'   />"
                                        End If

                                        If BookSlot > 1 Then
                                            ClassExtraStr += " style='height:" & slotHeight * BookSlot - 14 & "px;'"
                                        End If
                                        ClassStr = "AppEditSlot app WCPer "
                                        Dim dtAppTime As Date
                                        If DateTime.TryParseExact(sDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & TimeSlot.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dtAppTime) Then
                                            dtAppTime = dtAppTime.AddMinutes(rowSchedule("SlotDuation"))
                                            If DateTime.Compare(dtAppTime, Date.Now) >= 0 Then
                                                ClassStr += " EditEvent"
                                            End If
                                        End If
                                        Dim strNoOfPatients As String = ""
                                        If Not (IsDBNull(rowsPatientApps(0)("IP_NO"))) Then
                                            strNoOfPatients = "---- <div class='IOButtonLeft'>IP</div>"
                                        End If

                                        strBuilder.AppendLine("<div id='AppNewSlot" & slotIndex & "_" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "' " & ClassExtraStr & " class='" & ClassStr & "'  >" & BookString & "<span class='AppTime'>" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(StrConv(BlockRemarks, VbStrConv.ProperCase)) & strNoOfPatients & " ")
                                        strBuilder.AppendLine("</div>")
                                        If BookSlot > 1 Then
                                            dTokenNo += (BookSlot - 1)
                                        End If

                                        ClassExtraStr = ""

                                    Else
                                        IsAvailSchBook = False
                                        ClassStr = "AppNewSlot gray WCPer"

                                        ClassExtraStr = ClassExtraStr + " data-mode='F'"
                                        ClassExtraStr = ClassExtraStr + " data-date='" & objGen.GetDateString(sDate, "dd/MM/yyyy") & "'"
                                        ClassExtraStr = ClassExtraStr + " data-ecod='" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "'"
                                        ClassExtraStr = ClassExtraStr + " data-doc='" & HttpUtility.HtmlEncode(StrConv(rowSchedule("MachineName"), VbStrConv.ProperCase)) & "'"
                                        ClassExtraStr = ClassExtraStr + " data-slot='" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & rowSchedule("SlotDuation").ToString & "'"
                                        ClassExtraStr = ClassExtraStr + " data-token='" & dTokenNo & "'"
                                        ClassExtraStr = ClassExtraStr + " data-rights='" & strRights & "'"

                                        Dim dtAppTime As Date
                                        If DateTime.TryParseExact(sDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & TimeSlot.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dtAppTime) Then
                                            If DateTime.Compare(dtAppTime, Date.Now()) >= 0 Then
                                                ClassStr += " NewEvent"
                                            End If
                                        End If
                                        strBuilder.AppendLine("<div id='AppNewSlot" & slotIndex & "_" & HttpUtility.HtmlEncode(rowSchedule("MachineCode").ToString) & "' " & ClassExtraStr & " class='" & ClassStr & "'  >" & TimeSlot.ToString("HH:mm", CultureInfo.InvariantCulture))
                                        strBuilder.AppendLine("</div>")
                                        slotTokenCount = 1
                                    End If
                                End If
                            End If
                            ' Clears the height style that the break branch leaves in
                            ' ClassExtraStr, so it does not carry into the next slot.
                            ClassExtraStr = ""

                            ' slotIndex keeps rising across schedules and machines, so block and
                            ' slot ids stay distinct even when a machine code repeats.
                            slotIndex += 1
                        Next
                        ' A spacer closes the slot list. The hidden paging fields that follow are
                        ' written after every drawn schedule row, so several copies can appear in
                        ' one response.
                        strBuilder.AppendLine("<div class='WCPer'></div>")
                        strBuilder.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
                        ' Last zero-based page index: 15 machines at 7 per page give 2.
                        strBuilder.AppendLine("<input type='hidden' id='txtPageCount' value='" & Math.Ceiling(SchTotalSlot / nDisplayCount) - 1 & "'/>")
                        ' txtCurDate echoes the date actually used, which is today when the
                        ' requested date was empty or invalid.
                        strBuilder.AppendLine("<input type='hidden' id='txtCurDate' value='" & sDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'/>")
                        If lastDocCode = "" Then
                            strBuilder.AppendLine(" </div>")
                            strBuilder.AppendLine(" </div>")
                        ElseIf machCount = 1 Then
                            strBuilder.AppendLine(" </div>")
                            strBuilder.AppendLine(" </div>")
                        ElseIf LastDocSlot = machCount - 1 Then
                            strBuilder.AppendLine(" </div>")
                            strBuilder.AppendLine(" </div>")
                        End If
                    End If
                    ' This is set for every row, drawn or not, so the separator and the
                    ' column-number adjustment follow each machine's row order even off the page.
                    lastDocCode = rowSchedule("MachineCode")
                    ' Codes are collected per schedule row, so a machine with two rows appears
                    ' twice.
                    AllMachStr = AllMachStr + rowSchedule("MachineCode").ToString & ","
                    LastDocSlot += 1
                Next
            Next
            ' Drops the trailing comma. When no row was visited the string is empty, Remove
            ' throws, and the Catch returns the failure text.
            AllMachStr = AllMachStr.Remove(AllMachStr.Length - 1)

            ' The summary counts every appointment loaded for the day, not only those in the
            ' columns on this page.
            strAppSummary.AppendLine(FillAppSummary(dtApp, sDate, sDate, AllMachStr))
            Dim parameters As New Dictionary(Of String, String)
            parameters.Add("MainData", strBuilder.ToString)
            parameters.Add("RightData", strAppSummary.ToString)
            Return parameters
        Catch ex As Exception
            ' The error is logged with the method name, the message and the request URL. Both
            ' result keys are still returned, each holding the same failure text.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message &
                                         " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

            Dim parameters As New Dictionary(Of String, String)
            parameters.Add("MainData", "Failed To Display Data")
            parameters.Add("RightData", "Failed To Display Data")
            Return parameters
        End Try
    End Function

    ''' <summary>
    ''' Registers a client script block on this page. When addScriptTag is True the script is first
    ''' wrapped in a document-ready handler, so it runs after the DOM is loaded.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If

        ' The key joins the current time to the second with a random number, so several
        ' registrations in one request do not share a key. The final True has the script manager
        ' add the script tags.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' Draws doctor columns for one day and writes them to the response. Only blocked slots produce
    ''' markup, followed by the appointment summary and the paging fields. The columns come either
    ''' from the day's schedule rows or, when bShowScheduledDoctors is False, from the codes in
    ''' sMachines.
    ''' </summary>
    Private Sub FillMachineSchedule(ByVal Hospital As String, ByVal sDate As String, ByVal sMachines As String, Optional ByVal nCurrentPage As Integer = 0, Optional ByVal nDisplayCount As Integer = 7, Optional ByVal bShowScheduledDoctors As Boolean = True)
        Dim Gen As New GenFunction
        Dim objCssdBLL As New Domain.CssdBLL
        Dim objAppBLL As New AppointmentBLL
        Dim dtSch As New DataTable
        Dim dtApp As New DataTable
        Dim ddate As Date
        Dim lastDco As String = ""
        Dim EquipmentArr As New List(Of Core.DoctorDto)
        Dim machineBLL As New Domain.DoctorBLL
        Dim objAppBlockBLL As New AppBlockBLL
        Dim dtAppSlotBlock As New DataTable
        Dim strBuilder As New Text.StringBuilder
        Dim slotHeight As Integer = 27
        Dim dispSlot As Integer = 0
        Dim userRights As New Core.UserRightsDto
        Dim objUserProfileBLL As New Domain.UserProfileBLL
        Dim userRits As New Core.UserRightsDto
        Dim machineDto As Core.DoctorDto

        Try
            Dim DummyDocCounts As Integer = nDisplayCount
            ' An empty or unparseable sDate falls back to today, as in the web method.
            If sDate = "" Then
                ddate = Date.Today
            Else
                If Gen.ConvertToDate(sDate, ddate, "dd/MM/yyyy") = False Then
                    ddate = Date.Today
                End If
            End If
            ' The Hospital argument is replaced by the session value before any use.
            Hospital = Session("HoCode")
            ' Unblocking is offered only with the UNBLOCKAPP menu right, granted exactly once.
            userRits.Delete = (New MenuBLL).GetUserMenuData(Hospital, Session("UserCode"), Session("UserName"), "AV", "S", "").Select("[CMENU_UNIQUEID]='UNBLOCKAPP'").Count = 1

            dtSch = objCssdBLL.GetScheduleForMachine(sMachines, ddate, ddate, Session("HoCode"))
            dtApp = objAppBLL.GetAppointmentAsDt(sMachines, ddate, ddate, Hospital)
            dtAppSlotBlock = objAppBlockBLL.GetAppSlotBlockingForDoctor(Hospital, sMachines, ddate, ddate)

            Dim drs() As DataRow

            If bShowScheduledDoctors = True Then
                ' fill schedule doctors
                For Each dr As DataRow In dtSch.Select("", "[DocCode]")
                    machineDto = New Core.DoctorDto
                    ' Rows are sorted by DocCode, so comparing with the previous code is enough to
                    ' keep one DTO per doctor. A fresh DTO is still created for every row and
                    ' dropped when it repeats.
                    If lastDco <> dr("DocCode") Then
                        machineDto.DoCode = dr("DocCode")
                        machineDto.DocName = dr("DocName")
                        machineDto.Speciality = dr("Speciality")
                        lastDco = machineDto.DoCode
                        EquipmentArr.Add(machineDto)
                    End If

                Next
            ElseIf bShowScheduledDoctors = False Then
                ' fill existing doctor dtos
                Dim dto As Core.DoctorDto = New Core.DoctorDto
                Dim crit As Core.Criteria = New Core.Criteria
                ' The IN list quotes each comma-separated code. For example, 'D1,D2' becomes
                ' 'D1','D2' inside outer quotes.
                crit.Add("DoCode", "IN", "'" & sMachines.Replace(",", "','") & "'", "")
                EquipmentArr = machineBLL.Retrieve(crit)
            End If
            ' DoctorCount sets both the column width and the page count written at the end.
            Dim DoctorCount As Integer = EquipmentArr.Count

            strBuilder.Append("<div style='width:100%; overflow:auto'>")

            Dim cnt As Integer = 0

            For Each temp As Core.DoctorDto In EquipmentArr
                cnt += 1

                ' This uses the same page window as the web method, counted over doctors: page 0
                ' with size 7 shows doctors 1 to 7.
                If cnt >= nCurrentPage * nDisplayCount + 1 And cnt < (nCurrentPage * nDisplayCount + 1) + nDisplayCount Then

                    dispSlot = IIf(DoctorCount < nDisplayCount, DoctorCount, nDisplayCount)
                    strBuilder.Append("<div class='divDocOuter' style='width:" & IIf(DoctorCount < nDisplayCount, Int(100 / DoctorCount), Int(100 / nDisplayCount)) & "%'>")
                    strBuilder.AppendLine("<div title='Dr. " & HttpUtility.HtmlEncode(StrConv(temp.DocName.Trim() & " (" & temp.Speciality.Trim(), VbStrConv.ProperCase)) & ")' class='DoctorHead'>Dr. " & HttpUtility.HtmlEncode(StrConv(temp.DocName.Trim() & " (" & temp.Speciality.Trim(), VbStrConv.ProperCase)) & ")</div>")
                    strBuilder.AppendLine("    <div class='DocDiv' id='DocDiv" & cnt & "'>")

                    Dim BookSlot As Integer = 1
                    ' TokenNo starts at 1 and is raised before each slot, so the first slot gets
                    ' token 2.
                    Dim TokenNo As Integer = 1
                    Dim IsAvailSchBook As Boolean = False
                    Dim ClassExtraStr As String = ""
                    For Each row As DataRow In dtSch.Select("[DocCode]='" & temp.DoCode & "'")
                        IsAvailSchBook = True
                        Dim dtFrom As Date = row("fromTime")
                        If Not (IsDBNull(row("ScheduleTitle"))) Then
                            strBuilder.AppendLine("<div class='SchTitleDiv'>" & HttpUtility.HtmlEncode(Trim(row("ScheduleTitle"))) & "</div>")
                        End If

                        ' ToTime itself is included. A 09:00 to 10:00 schedule in 15-minute slots
                        ' visits 09:00 through 10:00, five steps in all.
                        While dtFrom <= row("ToTime")
                            Dim QueryAppBlock As String = ""

                            TokenNo = TokenNo + 1
                            QueryAppBlock = "[AB_DoctorCode]='" & temp.DoCode & "' and "
                            ' Both bounds use the slot start here, so a slot matches when its
                            ' start lies between AB_AppNFrom and AB_AppNTo inclusive.
                            QueryAppBlock += Val(dtFrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                            QueryAppBlock += Val(dtFrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "
                            drs = dtAppSlotBlock.Select(QueryAppBlock)

                            If drs.Count > 0 Then
                                BookSlot = DateDiff(DateInterval.Minute, drs(0)("AB_AppFrom"), drs(0)("AB_AppTo"))
                                ' Adding one counts the end slot as well. For example, a 09:00 to
                                ' 09:30 block in 15-minute slots gives 3.
                                BookSlot = BookSlot / row("SlotDuation") + 1
                                ClassExtraStr = " data-date='" & row("datestring") & "'"
                                ClassExtraStr += " data-doc='" & HttpUtility.HtmlEncode(row("DocCode").ToString) & "'"
                                ClassExtraStr += " data-slot='" & dtFrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                ClassExtraStr += " data-Sch='" & row("ScheduleCode") & "'"
                                ClassExtraStr += " data-mode='B'"
                                ClassExtraStr += " data-app='" & drs(0)("APBLK_NO") & "'"
                                ' The id joins the day, the slot time, the token and the column
                                ' number, so it differs between slots and columns.
                                ClassExtraStr += " id='divSlot" & ddate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dtFrom.ToString("HHmm", CultureInfo.InvariantCulture) & TokenNo & cnt & "'"
                                ClassExtraStr += " data-token='" & TokenNo & "'"
                                ' add height
                                If BookSlot > 1 Then
                                    ClassExtraStr += " style='height:" & slotHeight * BookSlot - 14 & "px;'"
                                End If
                                Dim ClassStr As String = "appblock WCPer "

                                ' UnBlockEvent is considered only when the user holds the unblock
                                ' right, and then only while the block end plus one duration is
                                ' not past.
                                If userRits.Delete = True Then

                                    Dim dtAppTime As Date
                                    If DateTime.TryParseExact(ddate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & CDate(drs(0)("AB_AppTo")).ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dtAppTime) Then
                                        dtAppTime = dtAppTime.AddMinutes(row("SlotDuation"))
                                        If DateTime.Compare(dtAppTime, Date.Now) >= 0 Then
                                            ClassStr += " UnBlockEvent"
                                        End If
                                    End If
                                End If

                                ' A slot without a block writes nothing; the loop only moves the
                                ' time and token forward.
                                strBuilder.AppendLine("<div " & ClassExtraStr & " class='" & ClassStr & "'>" & "<span class='AppTime'>" & dtFrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(drs(0)("AB_BlockRemarks").ToString) & "")
                                strBuilder.AppendLine("</div>")
                                If BookSlot > 1 Then
                                    TokenNo += (BookSlot - 1)
                                End If

                                ClassExtraStr = ""
                            End If
                            ' add slot duration to time
                            If BookSlot = 0 Then
                                BookSlot = 1
                            End If
                            ' Skips the block's whole span at once, then resets BookSlot to 1 so
                            ' the next step is a single slot.
                            dtFrom = dtFrom.AddMinutes(row("SlotDuation") * BookSlot)
                            BookSlot = 1
                        End While
                        ' appblck footer
                        strBuilder.AppendLine("<div class='WCPer' style='height:50px;float:left;'>&nbsp;</div>")
                    Next
                    ' A doctor with no schedule rows gets a 'No Schedule' panel inside the column.
                    If Not IsAvailSchBook Then
                        strBuilder.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%' id='Doc01Div'>")
                        strBuilder.AppendLine("No Schedule")
                        strBuilder.AppendLine("    </div>")
                    End If
                    IsAvailSchBook = False
                    strBuilder.AppendLine("    </div>")


                    strBuilder.AppendLine("</div>")

                End If

            Next

            ' Unlike the web method, the summary is placed inside the same markup, and the whole
            ' string is written straight to the response.
            strBuilder.AppendLine(FillAppSummary(dtApp, ddate, ddate, sMachines))
            strBuilder.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            strBuilder.AppendLine("<input type='hidden' id='txtPageCount' value='" & Math.Ceiling(DoctorCount / nDisplayCount) - 1 & "'/>")
            strBuilder.AppendLine("<input type='hidden' id='txtCurDate' value='" & ddate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'/>")

            strBuilder.AppendLine("</div>")

            Response.Write(strBuilder.ToString)
        Catch ex As Exception
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message &
                                         " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On any error the response receives a fixed failure message after the log entry.
            Response.Write("Failed to Display Machine Schedules.")
        End Try

    End Sub


    ''' <summary>
    ''' Builds the summary panel from the appointment table. It gives five counts, each shown as a
    ''' label and a value, and ends with a hidden field holding the machine list. The date range
    ''' appears only in the click handlers.
    ''' </summary>
    Private Shared Function FillAppSummary(ByVal _dtApp As DataTable, ByVal dFromdate As Date, ByVal dToDate As Date, Optional ByVal MachCode As String = "") As String
        Dim Cnt As Integer = 0
        Dim strAppSummary As New Text.StringBuilder

        strAppSummary.AppendLine("   <h1 class='AppStatus'>Appointment Summary</h1>")
        ' Appointments counts only bookings that are not cancelled.
        Cnt = _dtApp.Select("[BOOK_CANCEL]='N'").Count
        ' Each count links to AppointmentDetails with a category code and the date range as
        ' dd/MM/yyyy. A zero count is shown without the click handler.
        Dim FunctionPara As String = "style='cursor:pointer;' onclick=""AppointmentDetails('APP','" & dFromdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "');"""
        strAppSummary.AppendLine("   <h1 class='Label'>Appointments</h1>")
        strAppSummary.AppendLine("   <h1 class='Values' " & IIf(Cnt > 0, FunctionPara, "") & " >" & Cnt & "</h1>")

        ' Select() without a filter returns every row, so Total includes cancelled bookings.
        Cnt = _dtApp.Select().Count
        FunctionPara = "style='cursor:pointer;' onclick=""AppointmentDetails('TOT','" & dFromdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "');"""
        strAppSummary.AppendLine("   <h1 class='Label LGBgC'>Total</h1>")
        strAppSummary.AppendLine("   <h1 class='Values' " & IIf(Cnt > 0, FunctionPara, "") & " >" & Cnt & "</h1>")

        ' New patients are non-cancelled bookings without a PT_NO.
        Cnt = _dtApp.Select("[PT_NO] is null and [BOOK_CANCEL]='N'").Count
        FunctionPara = "style='cursor:pointer;' onclick=""AppointmentDetails('NEW','" & dFromdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "');"""
        strAppSummary.AppendLine("   <h1 class='Label'>New Patients</h1>")
        strAppSummary.AppendLine("   <h1 class='Values' " & IIf(Cnt > 0, FunctionPara, "") & " >" & Cnt & "</h1>")

        ' Confirmed reads PTC_CONFIRM, not the CONFIRMAPP column that sets the grid's confirmed
        ' icon.
        Cnt = _dtApp.Select("[PTC_CONFIRM]='Y' and [BOOK_CANCEL]='N'").Count
        FunctionPara = "style='cursor:pointer;' onclick=""AppointmentDetails('CON','" & dFromdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "');"""
        strAppSummary.AppendLine("   <h1 class='Label'>Confirmed</h1>")
        strAppSummary.AppendLine("   <h1 class='Values' " & IIf(Cnt > 0, FunctionPara, "") & " >" & Cnt & "</h1>")

        ' Cancelled counts rows with BOOK_CANCEL = 'Y'. A value other than 'Y' or 'N' would be
        ' counted only in Total.
        Cnt = _dtApp.Select("[BOOK_CANCEL]='Y'").Count
        FunctionPara = "style='cursor:pointer;' onclick=""AppointmentDetails('CAN','" & dFromdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "');"""
        strAppSummary.AppendLine("   <h1 class='Label'>Cancelled</h1>")
        strAppSummary.AppendLine("   <h1 class='Values' " & IIf(Cnt > 0, FunctionPara, "") & " >" & Cnt & "</h1>")

        ' The machine list passed in is stored HTML-encoded in the hidden field
        ' txtSelectedDoctors.
        strAppSummary.AppendLine(" <input type='hidden' id='txtSelectedDoctors' value='" & HttpUtility.HtmlEncode(MachCode) & "'>")

        Return strAppSummary.ToString
    End Function

End Class
