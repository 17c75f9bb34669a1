-- Conciliacion_QV for the global sales report: the monthly and daily sales tables, the procedure
-- that closes a month, and the calendar of non-working days that SQL Server keeps in the database
-- NOMDB (here the schema nomdb). Loading this file again resets the data.
SET client_min_messages = warning;
DROP SCHEMA IF EXISTS dbo CASCADE;
DROP SCHEMA IF EXISTS nomdb CASCADE;
CREATE SCHEMA dbo;
CREATE SCHEMA nomdb;

CREATE TABLE dbo.Drctva_ventasglobalxmes_filas (
    id_vntagbmes int PRIMARY KEY,
    str_Mes varchar(20) NOT NULL,
    int_year int NOT NULL,
    dm_facturado numeric(18,2),
    dm_ingresos numeric(18,2),
    dm_GastosReal numeric(18,2),
    dm_Gastoppto numeric(18,2),
    dm_utld_absoluto numeric(18,2),
    dm_utld_relativoPct numeric(18,2),
    str_estatus varchar(20),
    dm_ingresodeseado_anual numeric(18,2),
    dm_gastoprydo_anual numeric(18,2)
);

CREATE TABLE dbo.Drctva_ventasglobalxdia_filas (
    dt_fecha_venta date NOT NULL,
    dm_facturado numeric(18,2),
    dm_ingreso numeric(18,2)
);

-- SQL Server returns these tables in the order of their clustered key, and the report shows and
-- indexes the rows in that order; PostgreSQL moves an updated row, so the report reads these views.
CREATE VIEW dbo.Drctva_ventasglobalxmes AS SELECT * FROM dbo.Drctva_ventasglobalxmes_filas ORDER BY id_vntagbmes;
CREATE VIEW dbo.Drctva_ventasglobalxdia AS SELECT * FROM dbo.Drctva_ventasglobalxdia_filas ORDER BY dt_fecha_venta;

CREATE TABLE nomdb.ViewCalendarioQV (
    Fecha date PRIMARY KEY,
    Descripcion varchar(60)
);

-- Sets the month's status to 'Res. Contable'; intResult is 1 when the month's row was updated, 0
-- when no row matches.
CREATE PROCEDURE dbo.RPT_VentasGlobal_ActualizarEstatusRegistro(str_mes varchar, OUT intResult int)
LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.Drctva_ventasglobalxmes m SET str_estatus = 'Res. Contable' WHERE m.str_Mes = $1;
    intResult := CASE WHEN FOUND THEN 1 ELSE 0 END;
END $$;

-- The data is of the current year, the year that the report shows.
SELECT date_part('year', current_date)::int AS year \gset

INSERT INTO dbo.Drctva_ventasglobalxmes VALUES
(1, 'Enero', :year, 1050000.00, 980000.00, 760000.00, 750000.00, 220000.00, 22.45, 'Res. Contable', 12000000.00, 9000000.00),
(2, 'Febrero', :year, 990000.00, 940000.00, 730000.00, 750000.00, 210000.00, 22.34, 'Res. Contable', 12000000.00, 9000000.00),
(3, 'Marzo', :year, 1120000.00, 1010000.00, 790000.00, 750000.00, 220000.00, 21.78, 'Res. Contable', 12000000.00, 9000000.00),
(4, 'Abril', :year, 1000000.00, 950000.00, 740000.00, 750000.00, 210000.00, 22.11, 'Res. Contable', 12000000.00, 9000000.00),
(5, 'Mayo', :year, 1080000.00, 1000000.00, 770000.00, 750000.00, 230000.00, 23.00, 'Res. Contable', 12000000.00, 9000000.00),
(6, 'Junio', :year, 1040000.00, 970000.00, 750000.00, 750000.00, 220000.00, 22.68, 'Res. Contable', 12000000.00, 9000000.00),
(7, 'Julio', :year, 0, 0, 0, 0, 0, 0, 'Proyectado', 12000000.00, 9000000.00),
(8, 'Agosto', :year, 0, 0, 0, 0, 0, 0, 'Proyectado', 12000000.00, 9000000.00),
(9, 'Septiembre', :year, 0, 0, 0, 0, 0, 0, 'Proyectado', 12000000.00, 9000000.00),
(10, 'Octubre', :year, 0, 0, 0, 0, 0, 0, 'Proyectado', 12000000.00, 9000000.00),
(11, 'Noviembre', :year, 0, 0, 0, 0, 0, 0, 'Proyectado', 12000000.00, 9000000.00),
(12, 'Diciembre', :year, 0, 0, 0, 0, 0, 0, 'Proyectado', 12000000.00, 9000000.00);

INSERT INTO dbo.Drctva_ventasglobalxdia VALUES
(make_date(:year, 7, 3), 52000.00, 48000.00),
(make_date(:year, 7, 4), 47500.50, 45000.00),
(make_date(:year, 7, 5), 50100.00, 0),
(make_date(:year, 12, 1), 51000.00, 47000.00),
(make_date(:year, 12, 4), 49800.00, 46500.25),
(make_date(:year, 12, 5), 53200.00, 50000.00);

INSERT INTO nomdb.ViewCalendarioQV VALUES
(make_date(:year, 1, 6), 'Reyes'),
(make_date(:year, 3, 20), 'Natalicio de Benito Juárez'),
(make_date(:year, 5, 1), 'Día del Trabajo'),
(make_date(:year, 9, 15), 'Independencia'),
(make_date(:year, 12, 12), 'Virgen de Guadalupe'),
(make_date(:year, 12, 25), 'Navidad');
