' SQL Server stand-in, not SQL Server: no SQL Server can be had on this project's machines, so this
' console program listens where the report's connection string points (127.0.0.1, port
' SQLSERVER_STUB_PORT, 1433 by default) and hands every statement to PostgreSQL (the Npgsql
' connection string SQLSERVER_STUB_PG; the database is db/schema.sql). TdsSession.vb speaks the
' part of TDS that System.Data.SqlClient sends.
Module Program
    Sub Main()
        Dim port = CInt(If(Environment.GetEnvironmentVariable("SQLSERVER_STUB_PORT"), "1433"))
        Dim postgres = If(Environment.GetEnvironmentVariable("SQLSERVER_STUB_PG"),
                          "Host=127.0.0.1;Database=conciliacion_qv;Username=rpt;Password=rpt")
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim session As New TdsSession(listener.AcceptTcpClient(), postgres)
            Dim thread As New Threading.Thread(AddressOf session.Run) With {.IsBackground = True}
            thread.Start()
        Loop
    End Sub
End Module
