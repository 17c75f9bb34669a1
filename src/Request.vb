' Reads sales figures for a reconciliation from SQL Server and updates their status, using the
' connection string held in the Constantes module. Each Request method builds its own adapter or
' command from that string, so no connection is shared between calls. Every query that filters by
' year uses the current year from the system clock. The DataTable methods return Nothing both when
' no rows come back and when any exception occurs, so callers must check for Nothing and cannot
' tell the two cases apart.
Imports System.Data.SqlClient




Public Module Constantes
    ''' <summary>
    ''' Read from the application configuration entry named "Conciliacion_QV" the first time the
    ''' module is touched, and passed to every adapter and command in Request.
    ''' </summary>
    Public ReadOnly _str_Conexion As String = ConfigurationManager.ConnectionStrings("Conciliacion_QV").ConnectionString


    Public Const _CountMeses As Integer = 12
End Module
Public Class Request
    ''' <summary>
    ''' Returns every column and row of the monthly sales table with no year filter.
    ''' </summary>
    Public Function ListarVentasGlblxMes() As DataTable
        Dim str_sqlQuery As String = Nothing, Sqld As SqlDataAdapter, Dt_Albvta, Dt_AlbvtaF As DataTable

        str_sqlQuery = "SELECT * FROM dbo.Drctva_ventasglobalxmes "

        Sqld = New SqlDataAdapter(str_sqlQuery, _str_Conexion)
        Dt_Albvta = New DataTable

        Try
            ' Fill opens the closed connection itself and closes it again afterwards, so no
            ' explicit Open or Close is needed here.
            Sqld.Fill(Dt_Albvta)

            If Dt_Albvta.Rows.Count > 0 Then

                Dt_AlbvtaF = Dt_Albvta
            Else
                Dt_Albvta = Nothing
                Dt_AlbvtaF = Dt_Albvta
            End If
        Catch ex As Exception
            Dt_Albvta = Nothing
            Dt_AlbvtaF = Dt_Albvta

        End Try


        Return Dt_AlbvtaF
    End Function

    ''' <summary>
    ''' Issues the same unfiltered select on the monthly table as ListarVentasGlblxMes and follows
    ''' the same rule of returning Nothing when the table is empty or the query fails.
    ''' </summary>
    Public Function ListaMeses() As DataTable
        Dim str_sqlQuery As String = Nothing, Sqld As SqlDataAdapter, Dt_Albvta, Dt_AlbvtaF As DataTable

        str_sqlQuery = "select * from dbo.Drctva_ventasglobalxmes"

        Sqld = New SqlDataAdapter(str_sqlQuery, _str_Conexion)
        Dt_Albvta = New DataTable

        Try
            Sqld.Fill(Dt_Albvta)

            If Dt_Albvta.Rows.Count > 0 Then

                Dt_AlbvtaF = Dt_Albvta
            Else
                Dt_Albvta = Nothing
                Dt_AlbvtaF = Dt_Albvta
            End If
        Catch ex As Exception
            Dt_Albvta = Nothing
            Dt_AlbvtaF = Dt_Albvta

        End Try


        Return Dt_AlbvtaF
    End Function

    Public Function Total_VentasGlobalxMes(intmes As Integer) As DataTable

        Dim str_sqlQuery As String = Nothing, Sqld As SqlDataAdapter, Dt_Albvta As DataTable
        Dim Dt_AlbvtaF As DataTable

        ' Month-to-date of the current year: id_vntagbmes < intmes + 1 keeps months 1 through
        ' intmes, e.g. intmes = 3 keeps ids 1, 2 and 3. relativo is (income - actual expense) /
        ' income * 100, e.g. income 200 and expense 150 give 25; it is NULL while income is 0.
        str_sqlQuery = "select 'Totales' as lbl_total, SUM(dm_facturado) as facturado, SUM(dm_ingresos) as ingresos, SUM(dm_GastosReal) as gastoreal, SUM(dm_gastoppto) as gastoppto, SUM(dm_utld_absoluto) as utlabsoluto, ((SUM(dm_ingresos)) - (SUM(dm_GastosReal))) / NULLIF(SUM(dm_ingresos), 0) * 100 as relativo from dbo.Drctva_ventasglobalxmes where int_year = @year and id_vntagbmes < " & intmes + 1

        Sqld = New SqlDataAdapter(str_sqlQuery, _str_Conexion)
        ' Because the year comes from the clock, results switch to the new year's months as soon
        ' as the date rolls over.
        Sqld.SelectCommand.Parameters.AddWithValue("@year", Now.Year)
        Dt_Albvta = New DataTable

        Try
            ' An aggregate with no GROUP BY always yields exactly one row, so the Rows.Count check
            ' passes even when no month matches; the sums in that row are then DBNull.
            Sqld.Fill(Dt_Albvta)

            If Dt_Albvta.Rows.Count > 0 Then

                Dt_AlbvtaF = Dt_Albvta
                Return Dt_AlbvtaF
            Else
                Dt_Albvta = Nothing
                Dt_AlbvtaF = Dt_Albvta
                Return Dt_AlbvtaF
            End If
        Catch ex As Exception
            Dt_Albvta = Nothing
            Dt_AlbvtaF = Dt_Albvta
            Return Dt_AlbvtaF

        End Try

    End Function


    ''' <summary>
    ''' The month is compared with MONTH(dt_fecha_venta), which ranges from 1 to 12, so a caller
    ''' passes, for example, "3" for March.
    ''' </summary>
    Public Function Total_VentasGlobalxDia(Optional str_mes As String = Nothing) As DataTable

        Dim str_sqlQuery As String = Nothing, Sqld As SqlDataAdapter, Dt_Albvta As DataTable
        Dim Dt_AlbvtaF As DataTable

        str_sqlQuery = "select SUM(dm_facturado) as total_facturado, SUM(dm_ingreso) as total_ingreso from dbo.Drctva_ventasglobalxdia " &
                       "where MONTH(dt_fecha_venta) = @mes and YEAR(dt_fecha_venta) = @year"

        Sqld = New SqlDataAdapter(str_sqlQuery, _str_Conexion)
        ' A missing month is sent as an empty string rather than as a null parameter.
        Sqld.SelectCommand.Parameters.AddWithValue("@mes", If(str_mes, ""))
        Sqld.SelectCommand.Parameters.AddWithValue("@year", Now.Year)
        Dt_Albvta = New DataTable

        Try
            ' As in the monthly totals, the query returns one row even when no day matches, with
            ' DBNull in both sums.
            Sqld.Fill(Dt_Albvta)

            If Dt_Albvta.Rows.Count > 0 Then

                Dt_AlbvtaF = Dt_Albvta
                Return Dt_AlbvtaF
            Else
                Dt_Albvta = Nothing
                Dt_AlbvtaF = Dt_Albvta
                Return Dt_AlbvtaF
            End If
        Catch ex As Exception
            Dt_Albvta = Nothing
            Dt_AlbvtaF = Dt_Albvta
            Return Dt_AlbvtaF

        End Try


    End Function

    ''' <summary>
    ''' Sums budgeted expense over every year for rows whose status is 'Res. Contable', and returns
    ''' 0 when the query fails.
    ''' </summary>
    Public Function Sum_GastoPptoAprbdo() As Decimal

        Dim str_sqlQuery As String, Sqld As SqlDataAdapter, Dt_Albvta As DataTable
        Dim dm_gastoppto As Decimal = 0.0

        str_sqlQuery = "select SUM(dm_Gastoppto) as TotalGstPpto from dbo.Drctva_ventasglobalxmes where str_estatus = 'Res. Contable'"

        Sqld = New SqlDataAdapter(str_sqlQuery, _str_Conexion)
        Dt_Albvta = New DataTable

        Try
            Sqld.Fill(Dt_Albvta)

            If Dt_Albvta.Rows.Count > 0 Then

                ' When no row has that status, SUM is NULL, its text is empty, the conversion to
                ' Decimal throws, and the Catch returns 0.
                dm_gastoppto = Dt_Albvta.Rows(0).Item(0).ToString
                Return dm_gastoppto
            Else
                Dt_Albvta = Nothing
                Return dm_gastoppto
            End If
        Catch ex As Exception
            Dt_Albvta = Nothing
            Return dm_gastoppto

        End Try

    End Function

    ''' <summary>
    ''' Runs the stored procedure for the given month and returns the value the procedure puts in
    ''' its output parameter, or 0 if anything throws before that value is read.
    ''' </summary>
    Public Function Actualizar_VentaGlobal_EstatusRegistro(ByVal str_mes As String) As Integer

        Dim intResult As Integer = 0

        Dim Sqlcmd As SqlCommand
        Sqlcmd = New SqlCommand("RPT_VentasGlobal_ActualizarEstatusRegistro")

        Try

            With Sqlcmd
                .CommandType = CommandType.StoredProcedure
                .Connection = New SqlConnection(_str_Conexion)
                .Parameters.AddWithValue("str_mes", str_mes)
            End With

            Sqlcmd.Connection.Open()

            ' Add the Out Parameters for output 
            Sqlcmd.Parameters.Add("@intResult", SqlDbType.Int)
            Sqlcmd.Parameters("@intResult").Direction = ParameterDirection.Output
            ' The output parameter must be registered before this call, because the procedure
            ' writes its result into it during execution.
            Sqlcmd.ExecuteNonQuery()

            ' The output value is available only after ExecuteNonQuery has finished, which is why
            ' it is read here.
            intResult = Sqlcmd.Parameters("@intResult").Value

        Catch ex As Exception

            ' Closes the connection on failure as well, so a throw from ExecuteNonQuery does not
            ' leave it open.
            Sqlcmd.Connection.Close()
            Return intResult

        End Try

        Sqlcmd.Connection.Close()

        Return intResult

    End Function

    ''' <summary>
    ''' The month arrives as a string and goes to the query as a parameter, with the current year,
    ''' ordered by sale date.
    ''' </summary>
    Public Function Grid_VentasxDia(ByVal str_mes As String) As DataTable
        ' Returns Nothing when the month has no sales or the query fails.
        Dim str_sqlQuery As String = Nothing, Sqld As SqlDataAdapter, Dt_Albvta, Dt_AlbvtaF As DataTable

        str_sqlQuery = "SELECT * FROM dbo.Drctva_ventasglobalxdia " &
                       "WHERE MONTH(dt_fecha_venta) = @mes AND YEAR(dt_fecha_venta) = @year" & " ORDER BY dt_fecha_venta ASC"

        Sqld = New SqlDataAdapter(str_sqlQuery, _str_Conexion)
        Sqld.SelectCommand.Parameters.AddWithValue("@mes", If(str_mes, ""))
        Sqld.SelectCommand.Parameters.AddWithValue("@year", Now.Year)
        Dt_Albvta = New DataTable

        Try
            Sqld.Fill(Dt_Albvta)

            If Dt_Albvta.Rows.Count > 0 Then

                Dt_AlbvtaF = Dt_Albvta
            Else
                Dt_Albvta = Nothing
                Dt_AlbvtaF = Dt_Albvta
            End If
        Catch ex As Exception
            Dt_Albvta = Nothing
            Dt_AlbvtaF = Dt_Albvta

        End Try


        Return Dt_AlbvtaF
    End Function

End Class
