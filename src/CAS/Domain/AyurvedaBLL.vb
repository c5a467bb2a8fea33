Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Bookings and slot blocks of the therapy machines. ApBk_AppNFrom and ApBk_AppNTo hold start
    ''' and end as HHmm numbers.
    ''' </summary>
    Public Class AyurvedaBLL

        ''' <summary>
        ''' Returns the listed machines' bookings from fromDate to toDate, both days included.
        ''' Cancelled bookings are returned too, flagged in BOOK_CANCEL, and are not filtered out.
        ''' </summary>
        Public Function GetAppointmentForMachine(ByVal machines As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            ' confirmapp is selected twice, as CONFIRMAPP and PTC_CONFIRM, so readers of either
            ' name get the same value. ORDER BY uses only the time of day, so over several dates
            ' the rows of different days interleave by start time.
            Return GetDataTable("SELECT eq_code AS ""EQ_CODE"", to_char(book_frmtime, 'HH24MI')::int AS ""ApBk_AppNFrom"", " &
                                "to_char(book_totime, 'HH24MI')::int AS ""ApBk_AppNTo"", book_date + book_frmtime AS ""BOOK_FRMTIME"", " &
                                "book_date + book_totime AS ""BOOK_TOTIME"", book_cancel AS ""BOOK_CANCEL"", confirmapp AS ""CONFIRMAPP"", " &
                                "confirmapp AS ""PTC_CONFIRM"", ptc_name AS ""PTC_NAME"", bk_slno AS ""BK_SLNO"", ptc_mark AS ""PTC_MARK"", " &
                                "emergency_mark AS ""EMERGENCY_MARK"", ip_no AS ""IP_NO"", pt_no AS ""PT_NO"" FROM eq_booking " &
                                "WHERE eq_code = ANY(@p0) AND book_date BETWEEN @p1::date AND @p2::date ORDER BY book_frmtime", MachineList(machines), fromDate, toDate)
        End Function

        ''' <summary>
        ''' Shares EQ_CODE, ApBk_AppNFrom and ApBk_AppNTo with the booking query, so both tables can
        ''' be read the same way by those columns.
        ''' </summary>
        Public Function GetAppSlotBlockingForMachine(ByVal machines As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            ' Unlike AppBlockBLL's query, this one returns BLOCK_CANCEL and sorts by start time. A
            ' 14:05 start reads 1405 in ApBk_AppNFrom.
            Return GetDataTable("SELECT eq_code AS ""EQ_CODE"", to_char(eq_blockfromtime, 'HH24MI')::int AS ""ApBk_AppNFrom"", " &
                                "to_char(eq_blocktotime, 'HH24MI')::int AS ""ApBk_AppNTo"", block_date + eq_blockfromtime AS ""EQ_BLOCKFROMTIME"", " &
                                "block_date + eq_blocktotime AS ""EQ_BLOCKTOTIME"", block_cancel AS ""BLOCK_CANCEL"", remarks AS ""REMARKS"", " &
                                "eq_block_no AS ""EQ_BLOCK_NO"" FROM eq_block " &
                                "WHERE eq_code = ANY(@p0) AND block_date BETWEEN @p1::date AND @p2::date ORDER BY eq_blockfromtime", MachineList(machines), fromDate, toDate)
        End Function

    End Class

End Namespace
