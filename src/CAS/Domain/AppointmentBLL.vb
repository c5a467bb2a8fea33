Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The machines' bookings for the doctor schedule; bookings carry no hospital, so it does not narrow them.
    ''' </summary>
    Public Class AppointmentBLL

        Public Function GetAppointmentAsDt(ByVal machines As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal hospital As String) As DataTable
            Return New AyurvedaBLL().GetAppointmentForMachine(machines, fromDate, toDate)
        End Function

    End Class

End Namespace
