Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Reads the payment gateways set up for a hospital, with the swiping machine set against each.
    ''' </summary>
    Public Class PortalUserBLL

        ''' <summary>
        ''' The LEFT JOIN gives one row for each swiping machine of the gateway. A gateway without a
        ''' machine still gives one row with sw_code as DBNull. A gateway that belongs to another
        ''' hospital, or has another id or type, gives an empty table.
        ''' </summary>
        Public Function GetSavedGateways(ByVal hospitalCode As String, ByVal gatewayId As Integer, ByVal gatewayType As String) As DataTable
            Dim dtGateways As New DataTable
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString),
                  cmd As New NpgsqlCommand("SELECT g.pgc_merchantkey, g.pgc_hashkey, g.pgc_senturl, g.pgc_serviceprovider, s.sw_code FROM payment_gateway g " &
                                           "LEFT JOIN swiping_machine s ON s.sw_pgc_slno = g.pgc_slno WHERE g.pgc_hocode = @HoCode AND g.pgc_slno = @GatewayId AND g.pgc_type = @Type", con),
                  adapter As New NpgsqlDataAdapter(cmd)
                ' A hospital code of Nothing is sent as an empty string, which matches only
                ' gateways saved with an empty pgc_hocode.
                cmd.Parameters.AddWithValue("HoCode", If(hospitalCode, ""))
                cmd.Parameters.AddWithValue("GatewayId", gatewayId)
                cmd.Parameters.AddWithValue("Type", gatewayType)
                adapter.Fill(dtGateways)
            End Using
            Return dtGateways
        End Function
    End Class

End Namespace
