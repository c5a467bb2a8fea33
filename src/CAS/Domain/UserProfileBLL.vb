Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' User profiles; the pages here call none of its members.
    ''' </summary>
    Public Class UserProfileBLL
    End Class

End Namespace
