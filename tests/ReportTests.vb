' One test for each job of the report page (../shared/PROJECT.md), then the rules the jobs rest
' on. Each test loads db/schema.sql and its own data first; the figures follow from that data.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test reloads db/schema.sql into the one shared database and then drives the one running
''' page, so the tests must run one after another, as the assembly attribute makes them; run in
''' parallel, one test's LoadData would replace another's data in the middle of a request.
''' </summary>
Public Class ReportTests
    ' 20 days of this year's March, 5000 billed and 4000 collected each; March has 20 working days,
    ' as the calendar holds every weekday after the twentieth.
    Private Shared ReadOnly MarchSales As String =
        $"INSERT INTO dbo.Drctva_ventasglobalxdia SELECT d, 5000, 4000 FROM generate_series('{Now.Year}-03-01'::date, '{Now.Year}-03-20', '1 day') d; " &
        $"DELETE FROM nomdb.ViewCalendarioQV; INSERT INTO nomdb.ViewCalendarioQV SELECT d, 'x' FROM generate_series('{Now.Year}-03-01'::date, '{Now.Year}-03-31', '1 day') d " &
        "WHERE extract(isodow FROM d) < 6 ORDER BY d OFFSET 20;"
    ' Three months with 100000 of income each: 100000 a month, 1200000 a year projected.
    Private Const ThreeMonthsIncome As String =
        "UPDATE dbo.Drctva_ventasglobalxmes SET dm_ingresos = CASE WHEN id_vntagbmes <= 3 THEN 100000 ELSE 0 END;"

    ' March, as a 'Proyectado' month with a real expense of 22000, picked in the list.
    Private Shared Function OpenMarch() As String
        ' Row 3 gets the 'Proyectado' status because rows with that status render the action
        ' buttons that later tests press at grid index 2.
        LoadData(MarchSales & "UPDATE dbo.Drctva_ventasglobalxmes SET str_estatus = 'Proyectado', dm_GastosReal = 22000 WHERE id_vntagbmes = 3;")
        ' Naming the list as both the event target and a changed field imitates the postback a
        ' browser sends when month 3 is chosen in it.
        Return Post(Open(), "lst_rptMesID", "", "lst_rptMesID", "3")
    End Function

    ''' <summary>
    ''' Only this year's two sales count: 3000 + 5000 = 8000 billed over 2 collected days, and 8000
    ''' / 2 = 4000 average; last year's 7000 in the same month is left out.
    ''' </summary>
    <Fact>
    Public Sub OpenTheReport()
        Dim month = Today.Month
        ' Two sales this month, and one in the same month last year, which is not this month's.
        LoadData(String.Format("DELETE FROM dbo.Drctva_ventasglobalxdia; INSERT INTO dbo.Drctva_ventasglobalxdia VALUES " &
                               "('{1}-{0}-02', 3000, 2000), ('{1}-{0}-03', 5000, 4000), ('{2}-{0}-03', 7000, 7000); " &
                               "UPDATE dbo.Drctva_ventasglobalxmes SET dm_GastosReal = 1234.5 WHERE id_vntagbmes = {0};", month, Now.Year, Now.Year - 1))
        Dim page = Open()
        Dim fields = FormFields(page)
        Assert.Equal("Día: " & Today.ToString("dd/MM/yyyy"), Text(page, "lbl_formfechaID"))
        Assert.Equal(month.ToString(), fields("lst_rptMesID"))
        Assert.Equal(2, Rows(page, "GrdVw_VentaxdiaID").Count)
        ' Neither annual amount is set by this test's statements, so both are the values that the
        ' reloaded database and page start with; amounts are written with a decimal comma.
        Assert.Equal("12000000,00", fields("txt_ingreso_dsdoyearID"))
        Assert.Equal("9000000,00", fields("txt_GastoPrydo_yearID"))
        Assert.Equal("1234,50", fields("txt_Gasto_RealID"))
        Assert.Equal("0", fields("txt_factdiaID"))
        Assert.Equal("8000,00", Text(page, "sp_TotalFactdoID"))
        Assert.Equal("2", Text(page, "sp_diasingrsID"))
        Assert.Equal("4000,00", Text(page, "sp_PmdioFactdoID"))
        ' The projection is the 4000 average times the working days, read back from the page
        ' because that count depends on the current month and the calendar table.
        Assert.Equal((4000 * CInt(Text(page, "sp_diashblsID"))).ToString() & ",00", Text(page, "sp_ProycnFactdoID"))
        Assert.Equal(12, Rows(page, "Grdvw_ventasglblxmesID").Count)
        ' Index 1 is the row's first cell, since Rows puts each row's style attribute at index 0.
        Assert.Equal("Totales", Rows(page, "Grdvw_Total_vntsglblxmesID")(0)(1))
    End Sub

    <Fact>
    Public Sub PickAnotherMonth()
        Dim page = OpenMarch()
        Assert.Equal("Marzo - " & Now.Year, Text(page, "lbl_Mes_Year_TotalID"))
        Assert.Equal(20, Rows(page, "GrdVw_VentaxdiaID").Count)
        Assert.Equal("20", Text(page, "sp_diashblsID"))
        Assert.Equal("20", Text(page, "sp_diasingrsID"))
        ' 20 days × 5000 gives 100000, and the averages below divide by the 20 collected days.
        Assert.Equal("100000,00", Text(page, "sp_TotalFactdoID"))
        Assert.Equal("5000,00", Text(page, "sp_PmdioFactdoID"))
        Assert.Equal("4000,00", Text(page, "sp_PmdioIngsoID"))
        ' Projections are the average times 20 working days: 5000 × 20 = 100000 and 4000 × 20 =
        ' 80000.
        Assert.Equal("100000,00", Text(page, "sp_ProycnFactdoID"))
        Assert.Equal("80000,00", Text(page, "sp_ProycnIngsoID"))
        ' The 22000 set by OpenMarch comes back formatted with two decimals.
        Assert.Equal("22000,00", FormFields(page)("txt_Gasto_RealID"))
        ' The placeholder is not a month: choosing it brings back the current month.
        page = Post(page, "lst_rptMesID", "", "lst_rptMesID", "Seleccione un Mes")
        Assert.Equal(Today.Month.ToString(), FormFields(page)("lst_rptMesID"))
    End Sub

    <Fact>
    Public Sub ChangeTheDesiredAnnualIncome()
        LoadData(ThreeMonthsIncome)
        Dim page = Post(Open(), "txt_ingreso_dsdoyearID", "", "txt_ingreso_dsdoyearID", "1000000")
        Assert.Equal("1200000", Text(page, "sp_ingsopryanualID"))
        ' 16,67 is (1200000 − 1000000) / 1200000, so the deviation is taken against the projected
        ' income, not the desired one.
        Assert.Equal("16,67", Text(page, "sp_desviacionID"))
        ' No month has income yet: there is no projection, and no deviation from it.
        LoadData("UPDATE dbo.Drctva_ventasglobalxmes SET dm_ingresos = 0;")
        page = Post(Open(), "txt_ingreso_dsdoyearID", "", "txt_ingreso_dsdoyearID", "1000000")
        Assert.Equal({"0", "0,00"}, {Text(page, "sp_ingsopryanualID"), Text(page, "sp_desviacionID")})
    End Sub

    <Fact>
    Public Sub ChangeTheProjectedAnnualExpense()
        LoadData(ThreeMonthsIncome)
        ' An empty event target posts the form as a plain submit, carrying both expense fields
        ' changed at once.
        Dim page = Post(Open(), "", "", "txt_GastoPrydo_yearID", "900000", "txt_GastoApdo_IncmtoApdoID", "600000")
        ' Each utility is (1200000 − expense) / 1200000 of the projected income: 900000 leaves 25
        ' % and 600000 leaves 50 %, the second shown with one decimal.
        Assert.Equal("25,00", Text(page, "sp_GastoPrydo_UtldID"))
        Assert.Equal("50,0", Text(page, "sp_GastoApdo_IncmtoApdo_UtldID"))
        Assert.Equal("900000", Text(page, "sp_GastoIncmtoxApbarID"))
        Assert.Equal("25,00", Text(page, "sp_GastoIncmtoxApbar_UtldID"))
    End Sub

    <Fact>
    Public Sub ChangeTheMonthsRealExpense()
        ' 8000 replaces the 22000 that OpenMarch set as March's real expense.
        Dim page = Post(OpenMarch(), "txt_Gasto_RealID", "", "txt_Gasto_RealID", "8000")
        Assert.Equal("8000", FormFields(page)("txt_Gasto_RealID"))
        ' btn_view$6 is the view button of grid row 6, July, since rows count from January at 0.
        Dim july = Rows(Post(page, "Grdvw_ventasglblxmesID", "btn_view$6"), "Grdvw_ventasglblxmesID")(6)
        ' Cells 5 and 7 show the 8000 expense and 72000, which is March's 80000 collected less
        ' 8000, just as 58000 is 80000 less 22000 in CalculateAndSaveAMonthRow.
        Assert.Equal({"Julio", "8000,00", "72000,00"}, {july(2), july(5), july(7)})
    End Sub

    <Fact>
    Public Sub PickADate()
        LoadData("INSERT INTO dbo.Drctva_ventasglobalxdia VALUES ('2017-03-09', 1500.5, 1200);")
        ' The picker takes dates as day/month/year, so 09/03/2017 is 9 March.
        Dim page = Post(Open(), "datepickerID", "", "datepickerID", "09/03/2017")
        Assert.Equal({"1500,50", "1200,00"}, {FormFields(page)("txt_factdiaID"), FormFields(page)("txt_ingsodiaID")})
        page = Post(page, "datepickerID", "", "datepickerID", "10/03/2017")
        ' A date with no stored sale gives bare zeros, not 0,00.
        Assert.Equal({"0", "0"}, {FormFields(page)("txt_factdiaID"), FormFields(page)("txt_ingsodiaID")})
    End Sub

    <Fact>
    Public Sub SaveADaysSale()
        ' An empty string reloads only the schema, so no sale exists yet for the date.
        LoadData("")
        Dim saved = "SELECT dm_facturado, dm_ingreso FROM dbo.Drctva_ventasglobalxdia WHERE dt_fecha_venta = '2017-03-10'"
        Dim page = Post(Open(), "datepickerID", "", "datepickerID", "10/03/2017")
        ' The amounts are typed with a decimal comma; psql returns them with a point and two
        ' decimals.
        page = Post(page, "", "", "btn_actvntdiaID", "Guardar", "txt_factdiaID", "1500,5", "txt_ingsodiaID", "1200")
        Assert.Equal("1500.50|1200.00", Sql(saved))
        Post(page, "", "", "btn_actvntdiaID", "Guardar", "txt_factdiaID", "1600", "txt_ingsodiaID", "1300,25")
        ' A second save for the same date must update the row: two rows would give two output
        ' lines and fail the comparison.
        Assert.Equal("1600.00|1300.25", Sql(saved))
    End Sub

    <Fact>
    Public Sub CalculateAndSaveAMonthRow()
        Dim page = Post(OpenMarch(), "Grdvw_ventasglblxmesID", "btn_calcular$2")
        ' Billed 100000 × 0.90, income 80000, expense 22000, remaining budget (9000000 − 3750000
        ' approved in the five closed months) / 12, profit 58000, 72.5 %.
        Dim saved = "SELECT dm_facturado, dm_ingresos, dm_GastosReal, dm_Gastoppto, dm_utld_absoluto, dm_utld_relativoPct FROM dbo.Drctva_ventasglobalxmes WHERE id_vntagbmes = 3"
        ' 437500 is (9000000 − 3750000) / 12 = 5250000 / 12, and 72.50 is 58000 / 80000 as a
        ' percentage.
        Assert.Equal("90000.00|80000.00|22000.00|437500.00|58000.00|72.50", Sql(saved))
        ' The grid shows the saved billed amount in cell 3 of March's row.
        Assert.Equal("90000,00", Rows(page, "Grdvw_ventasglblxmesID")(2)(3))
        ' April has no collected days: its projections are 0, and so is what is saved from them.
        Post(Post(page, "lst_rptMesID", "", "lst_rptMesID", "4"), "Grdvw_ventasglblxmesID", "btn_calcular$2")
        ' The query still reads row 3: button index 2 is March's row, but the figures come from
        ' the month picked in the list, April.
        Assert.StartsWith("0.00|0.00|", Sql(saved))
    End Sub

    <Fact>
    Public Sub QuickViewOfAMonthRow()
        Dim march = Rows(Post(OpenMarch(), "Grdvw_ventasglblxmesID", "btn_view$2"), "Grdvw_ventasglblxmesID")(2)
        ' The view shows the same figures that CalculateAndSaveAMonthRow saves, with the billed
        ' and budget amounts carrying a thousands point.
        Assert.Equal({"90.000,00", "80000,00", "22000,00", "437.500,00", "58000,00", "72,50"}, march.Skip(3).Take(6))
        ' Row 3's billed amount is still the value the schema loaded, so viewing computes without
        ' saving.
        Assert.Equal("1120000.00", Sql("SELECT dm_facturado FROM dbo.Drctva_ventasglobalxmes WHERE id_vntagbmes = 3"))
    End Sub

    <Fact>
    Public Sub CloseAMonth()
        LoadData("")
        Dim shown As Boolean
        ' btn_cerrar$6 is July's close button, and closing shows a message box.
        Dim page = PostAnswering(shown, Open(), "Grdvw_ventasglblxmesID", "btn_cerrar$6")
        Assert.True(shown)
        Assert.Equal("Res. Contable", Sql("SELECT str_estatus FROM dbo.Drctva_ventasglobalxmes WHERE id_vntagbmes = 7"))
        Dim july = Rows(page, "Grdvw_ventasglblxmesID")(6)
        Assert.Equal({"Julio", "Res. Contable"}, {july(2), july(9)})
        ' Ten entries are the style and nine cells: a closed row lacks the three extra cells a
        ' 'Proyectado' row has, which give it 13.
        Assert.Equal(10, july.Length)
    End Sub

    <Fact>
    Public Sub DailyIncomeChart()
        ' The sale of last year's March is not in this March's chart.
        LoadData($"INSERT INTO dbo.Drctva_ventasglobalxdia VALUES ('{Now.Year}-03-02', 100, 1500.5), ('{Now.Year}-03-03', 100, 0), ('{Now.Year}-03-07', 100, 200), ('{Now.Year - 1}-03-05', 100, 300);")
        ' Labels are the day numbers with nonzero collected income, so day 3's 0 is dropped;
        ' amounts keep two decimals with a point.
        Assert.Equal({"['2','7']", "[1500.50,200.00]"}, ChartData("3"))
        ' A month with no sales gives two empty arrays.
        Assert.Equal({"[]", "[]"}, ChartData("4"))
    End Sub

    ' Rules the jobs rest on.

    <Fact>
    Public Sub WorkingDaysAreTheDaysLessWeekendsAndCalendarDates()
        ' This year's March, with its first Wednesday in the calendar, and its first Saturday, which
        ' is counted once.
        Dim weekdays = CInt(Sql($"SELECT count(*) FROM generate_series('{Now.Year}-03-01'::date, '{Now.Year}-03-31', '1 day') d WHERE extract(isodow FROM d) < 6"))
        LoadData($"DELETE FROM nomdb.ViewCalendarioQV; INSERT INTO nomdb.ViewCalendarioQV SELECT d, 'x' FROM generate_series('{Now.Year}-03-01'::date, '{Now.Year}-03-07', '1 day') d " &
                 "WHERE extract(isodow FROM d) IN (3, 6);")
        ' The expected count drops only the Wednesday: the Saturday is already out as a weekend
        ' day, so its calendar entry is not subtracted again.
        Assert.Equal((weekdays - 1).ToString(), Text(Post(Open(), "lst_rptMesID", "", "lst_rptMesID", "3"), "sp_diashblsID"))
    End Sub

    <Fact>
    Public Sub MonthsAfterTheSelectedOneAreHiddenAndOnlyProjectedRowsHaveButtons()
        LoadData("UPDATE dbo.Drctva_ventasglobalxmes SET str_estatus = 'Proyectado' WHERE id_vntagbmes = 2;")
        Dim grid = Rows(Post(Open(), "lst_rptMesID", "", "lst_rptMesID", "5"), "Grdvw_ventasglblxmesID")
        ' Picking May hides June and July: rows after the selected month carry visibility:hidden
        ' in their style.
        Assert.Equal({False, False, False, False, False, True, True}, grid.Take(7).Select(Function(r) r(0).Contains("visibility:hidden")))
        ' February, now 'Proyectado', has 13 entries, three cells more than January and March,
        ' which hold its buttons.
        Assert.Equal({10, 13, 10}, grid.Take(3).Select(Function(r) r.Length))
        ' The Proyectado status cell is styled with the label-warning class.
        Assert.Contains("label-warning", Regex.Match(Open(), "<td class=""([^""]*)""[^>]*>Proyectado").Groups(1).Value)
    End Sub

    <Fact>
    Public Sub SavingADaysSaleWithoutAnAmountShowsAnErrorAndSavesNothing()
        LoadData("")
        Dim shown As Boolean
        Dim page = Post(Open(), "datepickerID", "", "datepickerID", "10/03/2017")
        ' The billed field is left empty, and the page answers with a message box instead of
        ' saving.
        PostAnswering(shown, page, "", "", "btn_actvntdiaID", "Guardar", "txt_factdiaID", "", "txt_ingsodiaID", "1200")
        Assert.True(shown)
        ' Nothing for the date reached the table.
        Assert.Equal("0", Sql("SELECT count(*) FROM dbo.Drctva_ventasglobalxdia WHERE dt_fecha_venta = '2017-03-10'"))
    End Sub
End Class
