Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The machines' slot blocks under the names the doctor schedule reads; blocks carry no hospital.
    ''' </summary>
    Public Class AppBlockBLL

        Public Function GetAppSlotBlockingForDoctor(ByVal hospital As String, ByVal machines As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            ' Each block time comes back twice. to_char with 'HH24MI' cast to int gives an HHmm
            ' number (09:30 gives 930), and adding the time to block_date gives a timestamp on
            ' that day. Rows are not ordered.
            Return GetDataTable("SELECT eq_code AS ""AB_DoctorCode"", to_char(eq_blockfromtime, 'HH24MI')::int AS ""AB_AppNFrom"", " &
                                "to_char(eq_blocktotime, 'HH24MI')::int AS ""AB_AppNTo"", block_date + eq_blockfromtime AS ""AB_AppFrom"", " &
                                "block_date + eq_blocktotime AS ""AB_AppTo"", eq_block_no AS ""APBLK_NO"", remarks AS ""AB_BlockRemarks"" " &
                                "FROM eq_block WHERE eq_code = ANY(@p0) AND block_date BETWEEN @p1::date AND @p2::date", MachineList(machines), fromDate, toDate)
        End Function

    End Class

End Namespace
