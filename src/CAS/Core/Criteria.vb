Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Conditions on a BLL's fields, read as a DataTable filter expression.
    ''' </summary>
    Public Class Criteria
        Private ReadOnly filter As New Text.StringBuilder

        ''' <summary>
        ''' Adds "field operator value", the value being a literal (for IN, a list such as 'M1','M2');
        ''' the conjunction joins it to the next condition.
        ''' </summary>
        Public Sub Add(ByVal field As String, ByVal [operator] As String, ByVal value As String, ByVal conjunction As String)
            If [operator].ToUpper() = "IN" Then value = "(" & value & ")"
            filter.Append("[" & field & "] " & [operator] & " " & value & " " & conjunction & " ")
        End Sub

        Public Overrides Function ToString() As String
            Return filter.ToString().Trim()
        End Function

    End Class

End Namespace
