Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Machines and their schedules.
    ''' </summary>
    Public Class CssdBLL

        ''' <summary>
        ''' EQ_CODE and EQ_NAME of the machines with the status ("A" active) whose name holds the
        ''' filter; all of them for an empty filter.
        ''' </summary>
        Public Function GetMachines(ByVal status As String, ByVal filter As String) As DataTable
            Return GetDataTable("SELECT eq_code AS ""EQ_CODE"", eq_name AS ""EQ_NAME"" FROM eq_machine " &
                                "WHERE eq_status = @p0 AND (@p1 = '' OR eq_name ILIKE '%' || @p1 || '%') ORDER BY eq_name", status, filter)
        End Function

        ''' <summary>
        ''' The schedules of the listed machines (",M1,M2") in the hospital that cover the dates, by
        ''' machine and start. Times come back as timestamps on fromDate.
        ''' </summary>
        Public Function GetScheduleForMachine(ByVal machines As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal hospital As String) As DataTable
            Return GetDataTable("SELECT s.eq_code AS ""Machinecode"", m.eq_name AS ""MachineName"", " &
                                "@p1::date + s.from_time AS ""FromTime"", @p1::date + s.to_time AS ""ToTime"", " &
                                "s.slot_duration AS ""SlotDuation"", s.is_break AS ""ISBREAK"", " &
                                "@p1::date + s.break_start AS ""BreakStartTime"", @p1::date + s.break_end AS ""BreakEndTime"" " &
                                "FROM eq_schedule s JOIN eq_machine m ON m.eq_code = s.eq_code " &
                                "WHERE s.eq_code = ANY(@p0) AND s.ho_code = @p3 AND s.from_date <= @p2::date AND s.to_date >= @p1::date " &
                                "ORDER BY s.eq_code, s.from_time", MachineList(machines), fromDate, toDate, hospital)
        End Function

    End Class

End Namespace
