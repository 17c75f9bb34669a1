' Code-behind for a sales and income report covering one month of the current year. On the first
' request it shows today's date, fills the month list and loads that month's stored values: the
' daily grid, desired income, projected expense, real expense and the day's sale. Each postback
' then recomputes the derived figures through CargaVariables. Figures pass between methods as the
' text of spans and grid cells, so each step reads what an earlier step wrote, and changing the
' call order makes a step read stale or empty text. Grid row commands recompute one month's row
' and can write it to Drctva_ventasglobalxmes. The day button writes one row of
' Drctva_ventasglobalxdia, and a shared web method returns the month's income series for a chart.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class ventas_globales
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Data-access object used for the month list, the daily grid, the totals grids, the approved
    ''' budget sum and the status update. It is created with each page instance, so there is one per
    ''' request.
    ''' </summary>
    Dim objRequest As New Request
    ''' <summary>
    ''' On a postback only the derived figures are rebuilt from the posted control state. The stored
    ''' per-month values are loaded here on the first request and in the month-change handler.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsPostBack Then
            ' The placeholder is not a month: choosing it brings back the current month.
            If lst_rptMesID.SelectedIndex = 0 Then lst_rptMesID.SelectedValue = Today.Month()
            ' Load runs before the control change and postback events, so any handler that reruns
            ' this chain works from figures already recalculated once on this request.
            CargaVariables()
        Else
            lbl_formfechaID.InnerText = "Día: " & Today.Date
            ' VentaxDia and the day button split this text on "/" and read day, month and year in
            ' that order. The short date text must therefore come out in that form.
            datepickerID.Text = Today.Date
            ' Set before the list is bound: the value is held until LlenarMesesRpt binds the
            ' items, and then the current month is selected. Every method here treats the selected
            ' value as a month number from 1 to 12.
            lst_rptMesID.SelectedValue = Today.Month()
            LlenarMesesRpt()
            pnl_vntglblxdiaID.Visible = True
            'Cargamos el grid de las ventas por día
            Llenar_GridVentasxDia()
            'Cargamos el ingreso deseado
            Llenar_IngresoDeseadoAnual()
            'Cargamos el gasto proyectado
            Llenar_GastoProyectadoAnual()
            GastoReal()
            VentaxDia()
            ' From here on, the sequence is the same as in CargaVariables.
            LlenarMesYear_Registros()
            DiasHabiles()
            DiasCobradosxMes()
            LlenarTotal_VentasGlobalxMes()
            LlenarTotal_VentasGlobalxDia()
            LlenarIngresos_VentasGlobalxMes()
            LlenarGastos_VentasGlobalxMes()
            CalculosGenerales()
            LlenarVentasGblxMes()
            PanelesVisibles()
        End If
    End Sub

    ''' <summary>
    ''' Order of steps: DiasHabiles writes sp_diashblsID and DiasCobradosxMes writes sp_diasingrsID,
    ''' and LlenarTotal_VentasGlobalxDia reads both. LlenarTotal_VentasGlobalxMes binds the totals
    ''' grid, whose row 0 feeds the income and expense steps. LlenarIngresos_VentasGlobalxMes writes
    ''' the income spans that LlenarGastos_VentasGlobalxMes reads. That step writes
    ''' sp_GastoIncmtoxApbarID, which CalculosGenerales reads.
    ''' </summary>
    Public Sub CargaVariables()
        LlenarMesYear_Registros()
        DiasHabiles()
        DiasCobradosxMes()
        LlenarTotal_VentasGlobalxMes()
        LlenarTotal_VentasGlobalxDia()
        LlenarIngresos_VentasGlobalxMes()
        LlenarGastos_VentasGlobalxMes()
        CalculosGenerales()
        LlenarVentasGblxMes()
        PanelesVisibles()
    End Sub

    ''' <summary>
    ''' Binds the month grid and then styles it cell by cell. Column 0 holds the month number and is
    ''' hidden, and rows after the selected month are hidden. Column 8 holds the status and gets a
    ''' label class. Columns 9 to 11 are shown only on "Proyectado" rows.
    ''' </summary>
    Public Sub LlenarVentasGblxMes()
        Dim dt_lstmes As DataTable = Nothing
        Dim MesNumber As Integer = 0
        MesNumber = lst_rptMesID.SelectedValue
        dt_lstmes = objRequest.ListarVentasGlblxMes()
        If dt_lstmes IsNot Nothing Then
            Try
                Grdvw_ventasglblxmesID.DataSource = dt_lstmes
                Grdvw_ventasglblxmesID.DataBind()
                Grdvw_ventasglblxmesID.EmptyDataText = "No hay Datos"
                Dim TotalRowsxGrid As Integer = 0
                Dim MaxColumnsxGrid As Integer = 0
                TotalRowsxGrid = Grdvw_ventasglblxmesID.Rows.Count
                ' Columns.Count counts only the columns declared on the grid. The column cases
                ' below therefore take effect only when at least that many columns are declared.
                MaxColumnsxGrid = Grdvw_ventasglblxmesID.Columns.Count - 1 'menos uno porque siempre empieza en cero el index de la columna
                If (TotalRowsxGrid > 0) Then
                    Dim RowsCounter As Integer = 0
                    Dim c As Integer = 0
                    ' With 12 declared columns, MaxColumnsxGrid is 11 and MaxColumnsLoop is 12, so
                    ' c runs from 0 to 11. The column 9 case then still reaches cells 10 and 11.
                    Dim MaxColumnsLoop As Integer = MaxColumnsxGrid + 1 'mas uno para que siempre empiece desde 0 para arriba
                    For RowsCounter = 0 To TotalRowsxGrid - 1 Step 1
                        For c = 0 To MaxColumnsLoop - 1 Step 1
                            Dim rc As Integer = 0
                            ' For each column c, rc visits every row, and what is set depends only
                            ' on c and the row's own cells.
                            For rc = 0 To TotalRowsxGrid - 1 Step 1
                                If c = 0 Then
                                    ' visibility:hidden keeps the cell's space in the layout, so
                                    ' the columns stay aligned.
                                    Grdvw_ventasglblxmesID.Rows(rc).Cells(c).Attributes.CssStyle.Add("visibility", "hidden")
                                    'Ocultamos los meses no calendarizados
                                    If CInt(Grdvw_ventasglblxmesID.Rows(rc).Cells(c).Text) > MesNumber Then
                                        ' With March (3) selected, rows whose month number is 4 to
                                        ' 12 are hidden. A non-numeric cell makes CInt throw, and
                                        ' the Catch then ends the styling of all remaining cells.
                                        Grdvw_ventasglblxmesID.Rows(rc).Attributes.CssStyle.Add("visibility", "hidden")
                                    End If
                                End If

                                If c = 8 Then 'Columna Status
                                    Dim st As String = Nothing
                                    st = Grdvw_ventasglblxmesID.Rows(rc).Cells(c).Text
                                    ' Trailing spaces are trimmed so that a padded status value
                                    ' still matches the literals.
                                    st = RTrim(st)
                                    If st = "Res. Contable" Then
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c).CssClass = "label label-success"
                                    ElseIf st = "Proyectado" Then
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c).CssClass = "label label-warning"
                                    End If
                                    Grdvw_ventasglblxmesID.Rows(rc).Cells(c).Attributes.CssStyle.Add("padding", "4px")
                                    Grdvw_ventasglblxmesID.Rows(rc).Cells(c).Attributes.CssStyle.Add("vertical-align", "-moz-middle-with-baseline")
                                End If
                                If c = 9 Then
                                    Dim CampoStatus As String = Nothing
                                    ' The status is read from column 8, beside this one, because
                                    ' columns 9, 10 and 11 are switched together. For any other
                                    ' status only cell 9 is hidden, and cells 10 and 11 keep their
                                    ' current state.
                                    CampoStatus = Grdvw_ventasglblxmesID.Rows(rc).Cells(c - 1).Text
                                    CampoStatus = RTrim(CampoStatus)
                                    If CampoStatus = "Res. Contable" Then
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c).Visible = False
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c + 1).Visible = False
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c + 2).Visible = False
                                    ElseIf CampoStatus = "Proyectado" Then
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c).Visible = True
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c + 1).Visible = True
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c + 2).Visible = True
                                    Else
                                        Grdvw_ventasglblxmesID.Rows(rc).Cells(c).Visible = False
                                    End If
                                End If
                            Next rc
                        Next c
                    Next RowsCounter
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Binds the month totals grid. LlenarIngresos_VentasGlobalxMes reads row 0 cell 2 of it as
    ''' accumulated income, and LlenarGastos_VentasGlobalxMes reads row 0 cell 3 as accumulated
    ''' expense, so they depend on this column order. A binding error is swallowed and leaves the
    ''' grid as it was.
    ''' </summary>
    Public Sub LlenarTotal_VentasGlobalxMes()
        Dim dtTotal_vtasglbMes As DataTable = Nothing
        Dim MesNumber As Integer = 0
        MesNumber = lst_rptMesID.SelectedValue
        dtTotal_vtasglbMes = objRequest.Total_VentasGlobalxMes(MesNumber)
        Try
            Grdvw_Total_vntsglblxmesID.DataSource = dtTotal_vtasglbMes
            Grdvw_Total_vntsglblxmesID.DataBind()
            Grdvw_Total_vntsglblxmesID.EmptyDataText = "No hay Datos"
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Business days of the selected month in the current year: the days of the month, minus
    ''' Saturdays and Sundays, minus the weekdays listed in the calendar view. For example, a 30-day
    ''' month with 8 weekend days and one listed weekday gives 21. The calendar view is queried once
    ''' for each weekday.
    ''' </summary>
    Public Sub DiasHabiles()
        Dim days As Integer = 0
        Dim DayofWeek_Number As Integer = 0
        Dim MonthDate As Date = Nothing
        Dim NoWorkDay As Integer = 0
        Dim DayHabil As Integer = 0
        Dim Query_fndate As String = Nothing

        ' The year is always the server's current year, and only the month comes from the list.
        days = DateTime.DaysInMonth(Now.Year, CInt(lst_rptMesID.SelectedValue))

        For i = 1 To days
            ' The date is built as text from year, month and day and converted with CDate.
            MonthDate = CDate(Now.Year & "." & lst_rptMesID.SelectedValue & "." & i) ' formatear el index

            DayofWeek_Number = Weekday(MonthDate)
            If DayofWeek_Number = vbSunday Or DayofWeek_Number = vbSaturday Then ' si es domingo 1(vbsunday), si es sabado 7(vbSaturday)
                NoWorkDay = NoWorkDay + 1 ' obviamos los domingos y los sabados
            Else
                ' Only a weekday is looked up in the calendar: a weekend date is already counted.
                'code no work day exceptions
                Query_fndate = "select * from NOMDB.dbo.ViewCalendarioQV where Fecha = @Fecha"
                Dim dt_fndate = New SqlDataAdapter(Query_fndate, _str_Conexion)
                ' The date is sent as text, and the server converts it when it compares the value
                ' with Fecha.
                dt_fndate.SelectCommand.Parameters.AddWithValue("@Fecha", CStr(MonthDate))
                Dim dt_table_fndate = New DataTable()

                'Llenamos el grid
                Try
                    ' A failed lookup is swallowed, so that weekday counts as a working day.
                    dt_fndate.Fill(dt_table_fndate)
                    If dt_table_fndate.Rows.Count > 0 Then
                        ' Entra al condicional si encuentra disponible datos en fecha de no laboral
                        NoWorkDay = NoWorkDay + 1
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
        'code no work day exceptions
        DayHabil = days - NoWorkDay

        ' LlenarTotal_VentasGlobalxDia reads this text back as the multiplier for its month
        ' projections.
        sp_diashblsID.InnerText = DayHabil

    End Sub

    ''' <summary>
    ''' Counts the days of the selected month in the current year that have billed or income above
    ''' zero in the daily table. For example, 18 such rows give 18. count(*) returns exactly one
    ''' row, so Rows(0) exists whenever the query succeeds. If it fails, the span keeps its previous
    ''' text.
    ''' </summary>
    Public Sub DiasCobradosxMes()
        Dim query_cobrados As String = Nothing
        Dim da_cobrados As SqlDataAdapter
        Dim dt_cobrados As DataTable
        Dim dias As Integer = 0

        query_cobrados = "select count(*) as dias_cobrados from dbo.Drctva_ventasglobalxdia " &
                            "where MONTH(dt_fecha_venta) = @Mes and YEAR(dt_fecha_venta) = @Year " &
                            "and (dm_facturado > 0.00 or dm_ingreso > 0.00) "
        da_cobrados = New SqlDataAdapter(query_cobrados, _str_Conexion)
        da_cobrados.SelectCommand.Parameters.AddWithValue("@Mes", lst_rptMesID.SelectedValue)
        da_cobrados.SelectCommand.Parameters.AddWithValue("@Year", Now.Year)
        dt_cobrados = New DataTable
        Try
            da_cobrados.Fill(dt_cobrados)
            If dt_cobrados.Rows(0).Item(0).ToString <> "" Then
                dias = dt_cobrados.Rows(0).Item(0)
            End If
            ' This is the divisor for the daily averages. When it is 0, LlenarTotal_VentasGlobalxDia
            ' shows averages and projections of 0.
            sp_diasingrsID.InnerText = dias
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills the month list, with month names as text and id_vntagbmes as value. The placeholder
    ''' inserted at index 0 is why Page_Load treats index 0 as "no month".
    ''' </summary>
    Public Sub LlenarMesesRpt()
        Dim dt_lstmes As DataTable = Nothing
        Try
            dt_lstmes = objRequest.ListaMeses()
            If dt_lstmes IsNot Nothing Then
                Try

                    lst_rptMesID.DataSource = dt_lstmes
                    lst_rptMesID.DataMember = "dbo.Drctva_ventasglobalxmes"
                    lst_rptMesID.DataValueField = "id_vntagbmes"
                    lst_rptMesID.DataTextField = "str_Mes"
                    lst_rptMesID.DataBind()
                    ' The placeholder item gets the same string as its text and its value.
                    lst_rptMesID.Items.Insert(0, "Seleccione un Mes")
                Catch ex As Exception
                    ' If binding fails, a single "No hay datos" item is added instead.
                    lst_rptMesID.Items.Add("No hay datos")
                End Try
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes "&lt;month name&gt; - &lt;current year&gt;" into both headings, using the text of the
    ''' selected item.
    ''' </summary>
    Public Sub LlenarMesYear_Registros()
        Dim MesYear As String = Nothing
        MesYear = lst_rptMesID.SelectedItem.ToString & " - " & Now.Year()
        lbl_Mes_Year_TotalID.InnerText = MesYear
        lbl_ingrs_MesYearID.InnerText = MesYear

    End Sub

    ''' <summary>
    ''' Takes the month's billed and income totals (row 0, items 0 and 1) and divides each by the
    ''' days with sales to get a daily average. It then multiplies the average by the business days
    ''' to project the month. For example, 90000 billed over 18 days gives 5000.00, and with 21
    ''' business days the projection is 105000.00. Empty totals stay 0.
    ''' </summary>
    Public Sub LlenarTotal_VentasGlobalxDia()
        Dim dtTotal_vtasglbMes As DataTable = Nothing
        Dim TotalFact As Decimal = 0.00
        Dim TotalIngs As Decimal = 0.00
        Dim TotalFact_PromDia As Decimal = 0.00
        Dim TotalIngs_PromDia As Decimal = 0.00
        Dim TotalFact_ProyCon As Decimal = 0.00
        Dim TotalIngs_ProyCon As Decimal = 0.00

        dtTotal_vtasglbMes = objRequest.Total_VentasGlobalxDia(lst_rptMesID.SelectedValue)
        If dtTotal_vtasglbMes IsNot Nothing Then
            Try
                If dtTotal_vtasglbMes.Rows(0).Item(0).ToString <> "" Then
                    TotalFact = dtTotal_vtasglbMes.Rows(0).Item(0)
                End If
                If dtTotal_vtasglbMes.Rows(0).Item(1).ToString <> "" Then
                    TotalIngs = dtTotal_vtasglbMes.Rows(0).Item(1)
                End If

                sp_TotalFactdoID.InnerText = TotalFact.ToString
                sp_TotalIngsoID.InnerText = TotalIngs.ToString

                'Total de factura de venta del día
                If CInt(sp_diasingrsID.InnerText) > 0 Then TotalFact_PromDia = (TotalFact / CInt(sp_diasingrsID.InnerText))
                ' The rounded average is stored as text and read back with CDec below, so the
                ' projection is built from the rounded value and not from the exact quotient.
                sp_PmdioFactdoID.InnerText = Decimal.Round(TotalFact_PromDia, 2)

                'Total de factura de ingreso del día
                If CInt(sp_diasingrsID.InnerText) > 0 Then TotalIngs_PromDia = (TotalIngs / CInt(sp_diasingrsID.InnerText))
                sp_PmdioIngsoID.InnerText = Decimal.Round(TotalIngs_PromDia, 2)

                'Proyectado con Factura (#DiasLaboral * Prom_dia)
                TotalFact_ProyCon = (CDec(sp_PmdioFactdoID.InnerText) * CInt(sp_diashblsID.InnerText))
                sp_ProycnFactdoID.InnerText = Decimal.Round(TotalFact_ProyCon, 2)

                TotalIngs_ProyCon = (CDec(sp_PmdioIngsoID.InnerText) * CInt(sp_diashblsID.InnerText))
                sp_ProycnIngsoID.InnerText = Decimal.Round(TotalIngs_ProyCon, 2)

            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds the income projections. Months with income are counted across all rows of the month
    ''' table, with no year filter. Accumulated income from the totals grid divided by that count
    ''' gives the monthly projection, and the monthly projection times _CountMeses gives the annual
    ''' one. For example, 300000 over 3 months gives 100000 a month, and with _CountMeses at 12 that
    ''' is 1200000 a year.
    ''' </summary>
    Public Sub LlenarIngresos_VentasGlobalxMes()
        Dim MesesConIngreso As Integer = 0
        'Ingresos Proyectado Mensual
        Dim ProyMen As Decimal = 0.00
        Dim Query_ProyMen As String = Nothing
        Dim da_ProyMen As SqlDataAdapter
        Dim dt_ProyMen As DataTable
        Query_ProyMen = "select Count(dm_ingresos) as total from dbo.Drctva_ventasglobalxmes " &
        "where dm_ingresos > 0"
        da_ProyMen = New SqlDataAdapter(Query_ProyMen, _str_Conexion)
        dt_ProyMen = New DataTable
        Try
            da_ProyMen.Fill(dt_ProyMen)
            If dt_ProyMen.Rows.Count > 0 Then
                ' The count query returns one row, and the value is taken from the last row.
                Dim rwqv As DataRow = dt_ProyMen.Rows(dt_ProyMen.Rows.Count - 1)
                MesesConIngreso = CInt(rwqv("total"))
            End If
        Catch ex As Exception

        End Try
        ' Without a month with dm_ingresos > 0, the projections stay 0.
        If MesesConIngreso > 0 Then ProyMen = Decimal.Divide(Decimal.Round(CDec(Grdvw_Total_vntsglblxmesID.Rows(0).Cells(2).Text), 2), MesesConIngreso)
        ' Decimal.Round without digits rounds to a whole number, taking a midpoint to the even
        ' neighbour: 100000.5 becomes 100000.
        ProyMen = Decimal.Round(ProyMen)

        'Ingresos Proyectado Anual
        'Mensual proyectado por 12s
        Dim ProyAny As Decimal = 0.00
        If ProyMen > 0 Then
            ProyAny = ProyMen * _CountMeses
        End If
        ' This span receives the accumulated income cell text, not ProyMen.
        ' LlenarGastos_VentasGlobalxMes uses it as the income for the real margin.
        sp_ingsoprymesID.InnerText = Grdvw_Total_vntsglblxmesID.Rows(0).Cells(2).Text
        sp_ingsopryanualID.InnerText = ProyAny


        ' Deviation = (annual projection − desired income) / annual projection × 100. For example,
        ' 1200000 against a desired 1000000 gives 16.67. Without a projection it is 0.
        sp_desviacionID.InnerText = Format(If(ProyAny > 0, Decimal.Multiply(Decimal.Divide(Decimal.Subtract(ProyAny, txt_ingreso_dsdoyearID.Text), ProyAny), 100), 0), "##,##0.00")

    End Sub

    ''' <summary>
    ''' Every margin here is (income − expense) / income × 100, and 0 while the income is 0. For
    ''' example, income 500000 and expense 400000 give 20.00. The income values come from span
    ''' text set by LlenarIngresos_VentasGlobalxMes, so that step must run first.
    ''' </summary>
    Public Sub LlenarGastos_VentasGlobalxMes()
        'inicio Gasto Acumulado Real
        Dim GstoAcmldoReal As Decimal = 0.00
        Dim GastoPrydo_Anual As Decimal = 0.00
        Dim UtlidadReal As Decimal = 0.00
        ' Accumulated real expense comes from row 0 cell 3 of the totals grid, converted
        ' implicitly from its text.
        GstoAcmldoReal = Grdvw_Total_vntsglblxmesID.Rows(0).Cells(3).Text
        sp_GastoRlAcmldoID.InnerText = GstoAcmldoReal

        'Gasto Acumulado Real Utilidad
        If CDec(sp_ingsoprymesID.InnerText) <> 0 Then UtlidadReal = Decimal.Multiply(Decimal.Divide(Decimal.Subtract(sp_ingsoprymesID.InnerText, sp_GastoRlAcmldoID.InnerText), sp_ingsoprymesID.InnerText), 100)
        sp_GastoRlAcmldo_UtldID.InnerText = Format(UtlidadReal, "##,##0.00")
        'fin Gasto Acumulado Real

        'inicio Gasto Proyectado al año

        'Utilidad de gasto proyectado al año
        Dim UtilidadPrydo_yr As Decimal = 0.00
        ' Projected annual expense comes from the field that Llenar_GastoProyectadoAnual fills, or
        ' from the value the user posted in it.
        GastoPrydo_Anual = txt_GastoPrydo_yearID.Value
        ' With an annual projection of 1200000 and a projected expense of 900000, (1200000 −
        ' 900000) / 1200000 × 100 gives 25.00.
        If CDec(sp_ingsopryanualID.InnerText) <> 0 Then UtilidadPrydo_yr = Decimal.Multiply(Decimal.Divide(Decimal.Subtract(sp_ingsopryanualID.InnerText, GastoPrydo_Anual), sp_ingsopryanualID.InnerText), 100)
        sp_GastoPrydo_UtldID.InnerText = Format(UtilidadPrydo_yr, "##,##0.00")
        'fin Gasto proyectado al año

        'inicio Gasto Proyectado Aporte Deseado
        Dim Aporte_Deseado As Decimal = 0.00
        Dim UtilidadDeseada As Decimal = 0.00
        If CDec(sp_ingsopryanualID.InnerText) <> 0 Then UtilidadDeseada = Decimal.Multiply(Decimal.Divide(Decimal.Subtract(sp_ingsopryanualID.InnerText, txt_GastoApdo_IncmtoApdoID.Value), sp_ingsopryanualID.InnerText), 100)
        ' This result is stored without Format, so the span shows the full decimal value and not
        ' two decimals.
        sp_GastoApdo_IncmtoApdo_UtldID.InnerText = UtilidadDeseada
        'fin Gasto Proyectado Aporte Deseado

        'inicio Gasto Ingreso Proyectado Aporte Deseado
        Dim IncProyctoApDeseado As Decimal = 0.00
        Dim Utilidad_IncProyctoApDeseado As Decimal = 0.00
        ' This sum is written to sp_GastoIncmtoxApbarID, which CalculosGenerales uses as the
        ' amount the approved budget is subtracted from.
        IncProyctoApDeseado = Decimal.Add(GastoPrydo_Anual, Aporte_Deseado)
        sp_GastoIncmtoxApbarID.InnerText = IncProyctoApDeseado

        'Gasto Ingreso Proyectodo Aporte Deseado Utilidad
        If CDec(sp_ingsopryanualID.InnerText) <> 0 Then Utilidad_IncProyctoApDeseado = Decimal.Multiply(Decimal.Divide(Decimal.Subtract(sp_ingsopryanualID.InnerText, IncProyctoApDeseado), sp_ingsopryanualID.InnerText), 100)
        sp_GastoIncmtoxApbar_UtldID.InnerText = Format(Utilidad_IncProyctoApDeseado, "##,##0.00")
        'fin Gasto Ingreso Proyectado Aporte Deseado

    End Sub

    ''' <summary>
    ''' Runs after Load's CargaVariables. It first reloads the selected month's stored values: the
    ''' daily grid, desired income, projected expense, real expense and the day's sale. Then it
    ''' reruns the whole chain, so the figures on the page reflect the newly loaded values.
    ''' </summary>
    Private Sub lst_rptMesID_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lst_rptMesID.SelectedIndexChanged
        pnl_vntglblxdiaID.Visible = True
        'Cargamos el grid de las ventas por día
        Llenar_GridVentasxDia()
        'Cargamos el ingreso deseado
        Llenar_IngresoDeseadoAnual()
        'Cargamos el gasto proyectado
        Llenar_GastoProyectadoAnual()
        GastoReal()
        VentaxDia()
        'para Carga las variables
        LlenarMesYear_Registros()
        DiasHabiles()
        DiasCobradosxMes()
        LlenarTotal_VentasGlobalxMes()
        LlenarTotal_VentasGlobalxDia()
        LlenarIngresos_VentasGlobalxMes()
        LlenarGastos_VentasGlobalxMes()
        CalculosGenerales()
        LlenarVentasGblxMes()
        PanelesVisibles()
    End Sub

    ''' <summary>
    ''' Shows the approved budget sum. If that call fails, the span shows 0. It then spreads what
    ''' remains over the months still open: (sp_GastoIncmtoxApbarID − approved) / (_CountMeses −
    ''' sp_MesesContID). For example, (960000 − 600000) / (12 − 8) gives 90,000.00.
    ''' </summary>
    Public Sub CalculosGenerales()
        Dim GastoPptoAprbdo As Decimal = 0.00
        Dim PmdioRestPpto As Decimal = 0.00
        Try
            GastoPptoAprbdo = objRequest.Sum_GastoPptoAprbdo()
            sp_GastoAcmldoResContbID.InnerText = GastoPptoAprbdo
        Catch ex As Exception
            sp_GastoAcmldoResContbID.InnerText = GastoPptoAprbdo
        End Try

        PmdioRestPpto = Decimal.Divide(Decimal.Subtract(sp_GastoIncmtoxApbarID.InnerText, GastoPptoAprbdo), (_CountMeses - CInt(sp_MesesContID.InnerText)))
        sp_PmdioRestPptoID.InnerText = Format(PmdioRestPpto, "##,##0.00")

    End Sub

    ''' <summary>
    ''' A posted change to projected expense reruns the margin step so that the margins reflect the
    ''' new value.
    ''' </summary>
    Private Sub txt_GastoPrydo_yearID_ServerChange(sender As Object, e As EventArgs) Handles txt_GastoPrydo_yearID.ServerChange
        LlenarGastos_VentasGlobalxMes()
    End Sub

    Protected Sub txt_GastoReal_TextChanged(sender As Object, e As EventArgs)
        Dim d As TextBox = CType(Grdvw_ventasglblxmesID.Rows(7).FindControl("txt_GastoReal"), TextBox)
        Dim t As String = d.Text
    End Sub

    ''' <summary>
    ''' Copies the selected month's text into the month grid heading and shows that panel.
    ''' </summary>
    Public Sub PanelesVisibles()
        sp_MesGridID.InnerText = lst_rptMesID.SelectedItem.ToString
        pnl_MesGridID.Visible = True
    End Sub

    ''' <summary>
    ''' Loads the billed and income values of the date in the picker into the two day fields, or 0
    ''' and 0 when that date has no row. The picker text must have three numeric parts separated by
    ''' "/", day first. They are rebuilt year first as "y-m-d" for the query.
    ''' </summary>
    Public Sub VentaxDia()
        Dim dt_vntdia As SqlDataAdapter
        Dim dt_tbl_vntdia As DataTable
        Dim Matriz() As String = Split(datepickerID.Text, "/")
        Dim day As Integer = Matriz(0)
        Dim month As Integer = Matriz(1)
        Dim yr As Integer = Matriz(2)
        Dim f = Nothing
        Dim Facturado As Decimal = 0.00
        Dim Ingreso As Decimal = 0.00
        Dim Query_vntdiaBsqds As String = Nothing
        f = yr & "-" & month & "-" & day
        Query_vntdiaBsqds = "select dm_facturado, dm_ingreso from dbo.Drctva_ventasglobalxdia " &
        "where dt_fecha_venta = @Fecha"

        dt_vntdia = New SqlDataAdapter(Query_vntdiaBsqds, _str_Conexion)
        dt_vntdia.SelectCommand.Parameters.AddWithValue("@Fecha", f)
        dt_tbl_vntdia = New DataTable

        Try
            dt_vntdia.Fill(dt_tbl_vntdia) 'ok
            If dt_tbl_vntdia.Rows.Count > 0 Then
                ' If several rows share the date, the last one returned is shown.
                Dim rwqv As DataRow = dt_tbl_vntdia.Rows(dt_tbl_vntdia.Rows.Count - 1)
                Facturado = CDec(rwqv("dm_facturado"))
                Ingreso = CDec(rwqv("dm_ingreso"))
                txt_factdiaID.Value = Facturado
                txt_ingsodiaID.Value = Ingreso
            Else
                txt_factdiaID.Value = Facturado
                txt_ingsodiaID.Value = Ingreso
            End If
        Catch ex As Exception
        End Try

    End Sub

    Protected Sub Grdvw_ventasglblxmesID_SelectedIndexChanged(sender As Object, e As EventArgs)
        MsgBox("cerrar")
    End Sub

    Private Sub txt_Gasto_RealID_TextChanged(sender As Object, e As EventArgs) Handles txt_Gasto_RealID.TextChanged
        LlenarGastos_VentasGlobalxMes()
    End Sub

    ''' <summary>
    ''' Saves the day's values for the picker date. If a row for that date exists it is updated,
    ''' otherwise one is inserted. Fill runs the UPDATE or INSERT through the adapter's select
    ''' command and leaves the table empty. After the write, the margin step reruns.
    ''' </summary>
    Private Sub btn_actvntdiaID_Click(sender As Object, e As EventArgs) Handles btn_actvntdiaID.Click

        Dim dt_vntdia As SqlDataAdapter
        Dim dt_tbl_vntdia As DataTable
        Dim Matriz() As String = Split(datepickerID.Text, "/")
        Dim day As Integer = Matriz(0)
        Dim month As Integer = Matriz(1)
        Dim yr As Integer = Matriz(2)
        Dim f = Nothing
        Dim Facturado = txt_factdiaID.Value
        Dim Ingreso = txt_ingsodiaID.Value
        Dim Query_vntdiaBsqds As String = Nothing
        Dim Query_vntdiaUpdate As String = Nothing
        Dim Query_vntdiaInsert As String = Nothing
        f = yr & "-" & month & "-" & day
        Query_vntdiaBsqds = "select dm_facturado, dm_ingreso from dbo.Drctva_ventasglobalxdia " &
        "where dt_fecha_venta = @Fecha"

        dt_vntdia = New SqlDataAdapter(Query_vntdiaBsqds, _str_Conexion)
        dt_vntdia.SelectCommand.Parameters.AddWithValue("@Fecha", f)
        dt_tbl_vntdia = New DataTable
        'Llenamos el grid
        Try
            dt_vntdia.Fill(dt_tbl_vntdia)
            ' A decimal comma typed by the user becomes a dot before the value is sent as text.
            ' For example, "1500,75" is sent as "1500.75".
            Facturado = Replace(Facturado, ",", ".")
            Ingreso = Replace(Ingreso, ",", ".")
            If dt_tbl_vntdia.Rows.Count > 0 Then
                Query_vntdiaUpdate = "update dbo.Drctva_ventasglobalxdia set dm_facturado = @Facturado, dm_ingreso = @Ingreso " &
                      "where dt_fecha_venta = @Fecha"
                Dim dt_updtvntdia = New SqlDataAdapter(Query_vntdiaUpdate, _str_Conexion)
                dt_updtvntdia.SelectCommand.Parameters.AddWithValue("@Facturado", Facturado)
                dt_updtvntdia.SelectCommand.Parameters.AddWithValue("@Ingreso", Ingreso)
                dt_updtvntdia.SelectCommand.Parameters.AddWithValue("@Fecha", f)
                Dim dt_table_updtvntdia = New DataTable()
                'Llenamos el grid
                Try
                    dt_updtvntdia.Fill(dt_table_updtvntdia)
                    LlenarGastos_VentasGlobalxMes()
                Catch ex As Exception
                    MsgBox("Error al Actualizar la venta del día.")
                End Try
            Else
                Query_vntdiaInsert = "insert into dbo.Drctva_ventasglobalxdia(dt_fecha_venta,dm_facturado,dm_ingreso) " &
                "values(@Fecha,@Facturado,@Ingreso)"
                Dim dt_insrtvntdia = New SqlDataAdapter(Query_vntdiaInsert, _str_Conexion)
                dt_insrtvntdia.SelectCommand.Parameters.AddWithValue("@Fecha", f)
                dt_insrtvntdia.SelectCommand.Parameters.AddWithValue("@Facturado", Facturado)
                dt_insrtvntdia.SelectCommand.Parameters.AddWithValue("@Ingreso", Ingreso)
                Dim dt_table_insrtvntdia = New DataTable()
                'Llenamos el grid
                Try
                    dt_insrtvntdia.Fill(dt_table_insrtvntdia)
                    LlenarGastos_VentasGlobalxMes()
                Catch ex As Exception
                    MsgBox("Error Insertando la venta del día.")
                End Try
            End If
        Catch ex As Exception
            MsgBox("Error al buscar el registro de la venta.")
        End Try

    End Sub

    ''' <summary>
    ''' Picking another date reloads that day's stored values into the day fields.
    ''' </summary>
    Private Sub datepickerID_TextChanged(sender As Object, e As EventArgs) Handles datepickerID.TextChanged
        VentaxDia()
    End Sub

    ''' <summary>
    ''' Handles the buttons of the month grid, using CommandArgument as the row index. btn_calcular
    ''' recomputes the row from the page's figures and saves it, matching on the month name in cell
    ''' 1. btn_view performs the same computation without writing anything. btn_cerrar updates the
    ''' record's status. Any other command shows a message.
    ''' </summary>
    Protected Sub Grdvw_ventasglblxmesID_RowCommand(sender As Object, e As GridViewCommandEventArgs)
        If e.CommandName = "btn_calcular" Then
            'Calculos generales
            CalculosGenerales()
            Dim month As String = Nothing
            Dim dt_updtvntxmes As SqlDataAdapter
            Dim dt_updttbl_vntxmes As DataTable
            Dim dblFactdoIngresos As Object = 0.00
            Dim dblGstoRealPpto As Object = 0.00
            Dim dblIngresos As Object = 0.00
            Dim dblGstoApdo As Object = 0.00
            Dim dblUtldAbsoluto As Object = 0.00
            Dim dblUtldRelativoPct As Object = 0.00
            Dim Query_updtvtmes As String = Nothing
            Dim index As Integer = 0
            index = Convert.ToInt32(e.CommandArgument)
            month = Grdvw_ventasglblxmesID.Rows(index).Cells(1).Text
            month = month.Trim()
            Dim FactdoIngresos As Decimal = 0.00
            Dim IngresoProyectado As Decimal = 0.00
            Dim GstoRealPpto As Decimal = 0.00
            Dim GastoPptoApdroxMpycion As Decimal = 0.00
            Dim UtilidadAbsoluta As Decimal = 0.00
            Dim UtilidadRelativa As Decimal = 0.00
            ' Cell 2 is the month's projected billing times 0.90. For example, 105000.00 becomes
            ' 94,500.00.
            FactdoIngresos = CDec(sp_ProycnFactdoID.InnerText) * 0.90
            Grdvw_ventasglblxmesID.Rows(index).Cells(2).Text = Format(FactdoIngresos, "##,##0.00")

            'Columna Ingreso Proyectado    Campo = dm_ingresos y sp_ProycnIngsoID
            IngresoProyectado = sp_ProycnIngsoID.InnerText
            Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text = IngresoProyectado

            'Columna 4 Gasto Actual   Campo = dm_GastosReal y txt_Gasto_RealID
            GstoRealPpto = Format(CDec(txt_Gasto_RealID.Text), "##,##0.00")
            Grdvw_ventasglblxmesID.Rows(index).Cells(4).Text = GstoRealPpto

            'Columna 5 Gasto Proyectado    Campo = dm_gastoprydo_anual y sp_PmdioRestPptoID
            If RTrim(Grdvw_ventasglblxmesID.Rows(index).Cells(8).Text) = "Res. Contable" Then
                GastoPptoApdroxMpycion = Grdvw_ventasglblxmesID.Rows(index).Cells(4).Text
                Grdvw_ventasglblxmesID.Rows(index).Cells(5).Text = GastoPptoApdroxMpycion
            Else
                Grdvw_ventasglblxmesID.Rows(index).Cells(5).Text = sp_PmdioRestPptoID.InnerText
            End If


            'Columna 6 Utilidad Absoluta    Campo = dm_utld_absoluto
            UtilidadAbsoluta = Decimal.Subtract(Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text, txt_Gasto_RealID.Text)
            Grdvw_ventasglblxmesID.Rows(index).Cells(6).Text = UtilidadAbsoluta

            'Columna 7 Utilidad Relativa    Campo = dm_utld_relativoPct
            If CDec(Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text) <> 0 Then UtilidadRelativa = Decimal.Multiply(Decimal.Divide(Decimal.Subtract(Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text, Grdvw_ventasglblxmesID.Rows(index).Cells(4).Text), Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text), 100)
            Grdvw_ventasglblxmesID.Rows(index).Cells(7).Text = Format(UtilidadRelativa, "##,##0.00")

            ' Each cell is read back from its formatted text with CDec. It is then turned into
            ' text with any comma replaced by a dot before it is sent as a parameter.
            dblFactdoIngresos = CDec(Grdvw_ventasglblxmesID.Rows(index).Cells(2).Text)
            dblFactdoIngresos = Replace(dblFactdoIngresos, ",", ".")

            dblIngresos = CDec(Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text)
            dblIngresos = Replace(dblIngresos, ",", ".")

            dblGstoRealPpto = CDec(Grdvw_ventasglblxmesID.Rows(index).Cells(4).Text)
            dblGstoRealPpto = Replace(dblGstoRealPpto, ",", ".")

            dblGstoApdo = CDec(Grdvw_ventasglblxmesID.Rows(index).Cells(5).Text)
            dblGstoApdo = Replace(dblGstoApdo, ",", ".")

            dblUtldAbsoluto = CDec(Grdvw_ventasglblxmesID.Rows(index).Cells(6).Text)
            dblUtldAbsoluto = Replace(dblUtldAbsoluto, ",", ".")

            dblUtldRelativoPct = CDec(Grdvw_ventasglblxmesID.Rows(index).Cells(7).Text)
            dblUtldRelativoPct = Replace(dblUtldRelativoPct, ",", ".")

            Query_updtvtmes = "update dbo.Drctva_ventasglobalxmes " &
                            "set dm_facturado = @Facturado, " &
                            "dm_ingresos = @Ingresos, " &
                            "dm_GastosReal = @GastosReal, " &
                            "dm_Gastoppto = @Gastoppto, " &
                            "dm_utld_absoluto = @UtldAbsoluto, " &
                            "dm_utld_relativoPct = @UtldRelativoPct " &
                            "where str_Mes = @Mes"

            dt_updtvntxmes = New SqlDataAdapter(Query_updtvtmes, _str_Conexion)
            dt_updtvntxmes.SelectCommand.Parameters.AddWithValue("@Facturado", dblFactdoIngresos)
            dt_updtvntxmes.SelectCommand.Parameters.AddWithValue("@Ingresos", dblIngresos)
            dt_updtvntxmes.SelectCommand.Parameters.AddWithValue("@GastosReal", dblGstoRealPpto)
            dt_updtvntxmes.SelectCommand.Parameters.AddWithValue("@Gastoppto", dblGstoApdo)
            dt_updtvntxmes.SelectCommand.Parameters.AddWithValue("@UtldAbsoluto", dblUtldAbsoluto)
            dt_updtvntxmes.SelectCommand.Parameters.AddWithValue("@UtldRelativoPct", dblUtldRelativoPct)
            dt_updtvntxmes.SelectCommand.Parameters.AddWithValue("@Mes", month)

            dt_updttbl_vntxmes = New DataTable
            'Llenamos el grid
            Try
                dt_updtvntxmes.Fill(dt_updttbl_vntxmes)
                ' Rebinding shows the stored values in place of the edited cell texts and
                ' refreshes the totals grid.
                LlenarVentasGblxMes()
                LlenarTotal_VentasGlobalxMes()
            Catch ex As Exception
                MsgBox("Error Actualizando la fila.")
            End Try

        ElseIf e.CommandName = "btn_cerrar" Then
            'actualizar registro
            Dim index As Integer = 0
            Dim month As String = Nothing
            Dim Rspta_clsregist As Integer = 0

            index = Convert.ToInt32(e.CommandArgument)
            month = Grdvw_ventasglblxmesID.Rows(index).Cells(1).Text
            month = month.Trim()
            Try
                'Ejecutamos func
                Rspta_clsregist = objRequest.Actualizar_VentaGlobal_EstatusRegistro(month)
                ' A return value of 1 counts as success. Any other value shows the error message
                ' and leaves the grid as it is.
                If Rspta_clsregist = 1 Then
                    LlenarVentasGblxMes()
                    MsgBox("Registro Actualizado.")
                Else
                    MsgBox("Error Actualizando el registro.")
                End If
            Catch ex As Exception
                MsgBox("Error en el Procedimiento para actualizar el registro.")
            End Try

        ElseIf e.CommandName = "btn_view" Then
            ' boton vista rapida
            Dim FactdoIngresos As Decimal = 0.00
            Dim IngresoProyectado As Decimal = 0.00
            Dim GstoRealPpto As Decimal = 0.00
            Dim GastoPptoApdroxMpycion As Decimal = 0.00
            Dim UtilidadAbsoluta As Decimal = 0.00
            Dim UtilidadRelativa As Decimal = 0.00
            Dim index As Integer = 0

            ' Same computation as btn_calcular, but only the cells of this row change and nothing
            ' is written to the table.
            index = Convert.ToInt32(e.CommandArgument)

            'Columna Facturación/Ingresos   Campo = dm_facturado y sp_ProycnFactdoID
            FactdoIngresos = CDec(sp_ProycnFactdoID.InnerText) * 0.90
            Grdvw_ventasglblxmesID.Rows(index).Cells(2).Text = Format(FactdoIngresos, "##,##0.00")

            'Columna Ingreso Proyectado    Campo = dm_ingresos y sp_ProycnIngsoID
            IngresoProyectado = sp_ProycnIngsoID.InnerText
            Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text = IngresoProyectado

            'Columna 4 Gasto Actual   Campo = dm_GastosReal y txt_Gasto_RealID
            GstoRealPpto = Format(CDec(txt_Gasto_RealID.Text), "##,##0.00")
            Grdvw_ventasglblxmesID.Rows(index).Cells(4).Text = GstoRealPpto

            'Columna 5 Gasto Proyectado    Campo = dm_gastoprydo_anual y sp_PmdioRestPptoID
            If RTrim(Grdvw_ventasglblxmesID.Rows(index).Cells(8).Text) = "Res. Contable" Then
                GastoPptoApdroxMpycion = Grdvw_ventasglblxmesID.Rows(index).Cells(4).Text
                Grdvw_ventasglblxmesID.Rows(index).Cells(5).Text = GastoPptoApdroxMpycion
            Else
                Grdvw_ventasglblxmesID.Rows(index).Cells(5).Text = sp_PmdioRestPptoID.InnerText
            End If


            'Columna 6 Utilidad Absoluta    Campo = dm_utld_absoluto
            UtilidadAbsoluta = Decimal.Subtract(Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text, txt_Gasto_RealID.Text)
            Grdvw_ventasglblxmesID.Rows(index).Cells(6).Text = UtilidadAbsoluta

            'Columna 7 Utilidad Relativa    Campo = dm_utld_relativoPct
            If CDec(Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text) <> 0 Then UtilidadRelativa = Decimal.Multiply(Decimal.Divide(Decimal.Subtract(Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text, Grdvw_ventasglblxmesID.Rows(index).Cells(4).Text), Grdvw_ventasglblxmesID.Rows(index).Cells(3).Text), 100)
            Grdvw_ventasglblxmesID.Rows(index).Cells(7).Text = Format(UtilidadRelativa, "##,##0.00")
        Else
            MsgBox("Error Consulte al departamento de sistema.")
        End If


    End Sub

    ''' <summary>
    ''' Loads the selected month's stored real expense into txt_Gasto_RealID, matching on the month
    ''' text, and writes 0 when there is no row. A NULL value makes CDec fail, which shows the error
    ''' message.
    ''' </summary>
    Public Sub GastoReal()
        Dim dt_gstorl As SqlDataAdapter
        Dim dt_gstorl_tbl As DataTable
        Dim gstorl As Decimal = 0.00
        Dim Query_GstoRl As String = Nothing
        Dim mesyr As String = Nothing
        mesyr = lst_rptMesID.SelectedItem.ToString
        Query_GstoRl = "select dm_GastosReal from dbo.Drctva_ventasglobalxmes " &
        "where str_Mes = @Mes"

        dt_gstorl = New SqlDataAdapter(Query_GstoRl, _str_Conexion)
        dt_gstorl.SelectCommand.Parameters.AddWithValue("@Mes", mesyr)
        dt_gstorl_tbl = New DataTable

        Try
            dt_gstorl.Fill(dt_gstorl_tbl)
            If dt_gstorl_tbl.Rows.Count > 0 Then
                Dim rwqv As DataRow = dt_gstorl_tbl.Rows(dt_gstorl_tbl.Rows.Count - 1)
                gstorl = CDec(rwqv("dm_GastosReal"))
                txt_Gasto_RealID.Text = gstorl
            Else
                txt_Gasto_RealID.Text = gstorl
            End If
        Catch ex As Exception
            MsgBox("Error consultando el Gasto Real.")
        End Try

    End Sub

    ''' <summary>
    ''' Loads the selected month's desired annual income, matching on the trimmed month text. A NULL
    ''' value or a missing row gives 0. LlenarIngresos_VentasGlobalxMes uses this value for the
    ''' deviation.
    ''' </summary>
    Public Sub Llenar_IngresoDeseadoAnual()
        Dim dt_igdsyears As SqlDataAdapter
        Dim dt_tbl_igdsyears As DataTable
        Dim ingreso_dsdo As Decimal = 0.00
        Dim Query_igdsyears As String = Nothing
        Dim mesyr As String = Nothing
        mesyr = lst_rptMesID.SelectedItem.ToString
        mesyr = mesyr.Trim()
        Query_igdsyears = "select dm_ingresodeseado_anual from dbo.Drctva_ventasglobalxmes " &
        "where str_Mes = @Mes"

        dt_igdsyears = New SqlDataAdapter(Query_igdsyears, _str_Conexion)
        dt_igdsyears.SelectCommand.Parameters.AddWithValue("@Mes", mesyr)
        dt_tbl_igdsyears = New DataTable

        Try
            dt_igdsyears.Fill(dt_tbl_igdsyears)
            If dt_tbl_igdsyears.Rows.Count > 0 Then
                Dim rwqv As DataRow = dt_tbl_igdsyears.Rows(dt_tbl_igdsyears.Rows.Count - 1)
                ingreso_dsdo = CDec(IIf(rwqv("dm_ingresodeseado_anual") Is DBNull.Value, 0.00, rwqv("dm_ingresodeseado_anual")))
                txt_ingreso_dsdoyearID.Text = ingreso_dsdo
            Else
                txt_ingreso_dsdoyearID.Text = ingreso_dsdo
            End If
        Catch ex As Exception
            MsgBox("Error consultando el Ingreso Deseado del Año.")
        End Try


    End Sub

    ''' <summary>
    ''' Loads the selected month's projected annual expense into the field that
    ''' LlenarGastos_VentasGlobalxMes reads. A NULL value or a missing row gives 0.
    ''' </summary>
    Public Sub Llenar_GastoProyectadoAnual()
        Dim dt_gstoprydoyear As SqlDataAdapter
        Dim dt_tbl_gstoprydoyear As DataTable
        Dim gstoprydo As Decimal = 0.00
        Dim Query_gstoprydoyear As String = Nothing
        Dim mesyr As String = Nothing
        mesyr = lst_rptMesID.SelectedItem.ToString
        mesyr = mesyr.Trim()
        Query_gstoprydoyear = "select dm_gastoprydo_anual from dbo.Drctva_ventasglobalxmes " &
        "where str_Mes = @Mes"

        dt_gstoprydoyear = New SqlDataAdapter(Query_gstoprydoyear, _str_Conexion)
        dt_gstoprydoyear.SelectCommand.Parameters.AddWithValue("@Mes", mesyr)
        dt_tbl_gstoprydoyear = New DataTable

        Try
            dt_gstoprydoyear.Fill(dt_tbl_gstoprydoyear)
            If dt_tbl_gstoprydoyear.Rows.Count > 0 Then
                Dim rwqv As DataRow = dt_tbl_gstoprydoyear.Rows(dt_tbl_gstoprydoyear.Rows.Count - 1)
                'cambio para validar si nulo
                gstoprydo = CDec(IIf(rwqv("dm_gastoprydo_anual") Is DBNull.Value, 0.00, rwqv("dm_gastoprydo_anual")))
                txt_GastoPrydo_yearID.Value = gstoprydo
            Else
                txt_GastoPrydo_yearID.Value = gstoprydo
            End If
        Catch ex As Exception
            MsgBox("Error consultando el Gasto Proyectado del Año.")
        End Try

    End Sub


    ''' <summary>
    ''' A change to the desired income reruns the income step, so the deviation uses the new value.
    ''' </summary>
    Private Sub txt_ingreso_dsdoyearID_TextChanged(sender As Object, e As EventArgs) Handles txt_ingreso_dsdoyearID.TextChanged
        LlenarIngresos_VentasGlobalxMes()
    End Sub

    ''' <summary>
    ''' Sets the daily grid heading to the month's name and binds the rows for the selected month
    ''' number. A binding error shows a message and leaves the grid as it was.
    ''' </summary>
    Public Sub Llenar_GridVentasxDia()
        Dim dt_ventasxdia As DataTable = Nothing
        Dim Mes As Integer = 0
        sp_MesDiarioIngsosID.InnerText = lst_rptMesID.SelectedItem.ToString
        Mes = lst_rptMesID.SelectedValue
        dt_ventasxdia = objRequest.Grid_VentasxDia(Mes)
        If dt_ventasxdia IsNot Nothing Then
            Try
                GrdVw_VentaxdiaID.DataSource = dt_ventasxdia
                GrdVw_VentaxdiaID.DataBind()
                GrdVw_VentaxdiaID.EmptyDataText = "No hay Datos"

            Catch ex As Exception
                MsgBox("Error llenado las ventas por día.")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Page method for client script. It returns two strings shaped as script arrays for the given
    ''' month of the current year, holding the day numbers and the income of each day with income
    ''' above 0. For example, days 2 and 5 with incomes 1500,5 and 800 give "['2','5']" and
    ''' "[1500.5,800]". A Nothing month is sent as an empty string.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function getChartData(ByVal parameter1 As String) As List(Of String)
        Dim dr_daycob As SqlDataAdapter
        Dim ds_cobdia As DataSet
        Dim lst_String As New List(Of String)
        Dim query_cdiacob As String = Nothing
        query_cdiacob = "select DAY(dt_fecha_venta) as fecha_day,dm_ingreso from dbo.Drctva_ventasglobalxdia " & _
                        "where MONTH(dt_fecha_venta) = @Mes and YEAR(dt_fecha_venta) = @Year " & _
                        "and dm_ingreso > 0"
        dr_daycob = New SqlDataAdapter(query_cdiacob, _str_Conexion)
        dr_daycob.SelectCommand.Parameters.AddWithValue("@Mes", If(parameter1, String.Empty))
        dr_daycob.SelectCommand.Parameters.AddWithValue("@Year", Now.Year)
        ds_cobdia = New DataSet()


        Try
            dr_daycob.Fill(ds_cobdia)

            Dim dias_string As New System.Text.StringBuilder()
            Dim ingresos_string As New System.Text.StringBuilder()

            dias_string.Append("[")
            ingresos_string.Append("[")

            For Each row As DataRow In ds_cobdia.Tables(0).Rows
                dias_string.Append(String.Format("'{0}',", row("fecha_day").ToString()))
                ' The amount's text follows the server culture, so a decimal comma is turned into
                ' a dot to keep the array readable by script.
                Dim dm_ingreso = Replace(row("dm_ingreso").ToString(), ",", ".")
                ingresos_string.Append(String.Format("{0},", dm_ingreso))
            Next
            ' Removes the trailing comma left by the loop, when it added any, before the bracket is
            ' closed: a month without income gives "[]" and "[]".
            If ds_cobdia.Tables(0).Rows.Count > 0 Then
                ingresos_string.Length -= 1
                dias_string.Length -= 1
            End If
            ingresos_string.Append("]")
            dias_string.Append("]")
            lst_String.Add(dias_string.ToString())
            lst_String.Add(ingresos_string.ToString())
            Return lst_String
        Catch ex As Exception
            ' On a failure before anything is added, the list comes back empty instead of holding
            ' two strings.
            Return lst_String
        End Try
    End Function

End Class
