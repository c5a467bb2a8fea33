Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS

    ''' <summary>
    ''' Runs the BLLs' queries against the PostgreSQL database named by the connection string "CAS".
    ''' </summary>
    Friend Module DataAccess

        ''' <summary>
        ''' Fills a table from sql, whose parameters @p0, @p1, ... take values in order.
        ''' </summary>
        Friend Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using cmd As New NpgsqlCommand(sql, con)
                    For i As Integer = 0 To values.Length - 1
                        cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
                    Next
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' The machine codes of a list as the page sends it (",M1,M2"), empty entries skipped.
        ''' </summary>
        Friend Function MachineList(ByVal machines As String) As String()
            Return machines.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

    End Module

End Namespace
