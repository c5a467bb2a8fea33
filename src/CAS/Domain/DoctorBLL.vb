Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The machines read as doctors: DoCode and DocName are the machine's code and name.
    ''' </summary>
    Public Class DoctorBLL

        ''' <summary>
        ''' The machines that meet the criteria.
        ''' </summary>
        Public Function Retrieve(ByVal crit As Core.Criteria) As List(Of Core.DoctorDto)
            Dim list As New List(Of Core.DoctorDto)
            Dim dt As DataTable = GetDataTable("SELECT eq_code AS ""DoCode"", eq_name AS ""DocName"" FROM eq_machine ORDER BY eq_code")
            For Each row As DataRow In dt.Select(crit.ToString())
                list.Add(New Core.DoctorDto With {.DoCode = row("DoCode"), .DocName = row("DocName"), .Speciality = ""})
            Next
            Return list
        End Function

    End Class

End Namespace
