Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Filled by DoctorBLL.Retrieve from a machine row; Speciality stays empty.
    ''' </summary>
    Public Class DoctorDto
        Public Property DoCode As String
        Public Property DocName As String
        Public Property Speciality As String
    End Class

End Namespace
