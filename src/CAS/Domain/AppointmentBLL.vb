Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Bookings as the doctor schedule reads them: the machines' bookings.
    ''' </summary>
    Public Class AppointmentBLL

        Public Function GetAppointmentAsDt(ByVal machines As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal hospital As String) As DataTable
            Return New AyurvedaBLL().GetAppointmentForMachine(machines, fromDate, toDate)
        End Function

    End Class

End Namespace
