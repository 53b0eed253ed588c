' Starts the stand-ins of stubs/ until the process is stopped: the SQL Server replacement
' (TdsServer) and the DDNS stand-in (DdnsServer).
' Arguments: data folder, SQL port, sa password, DDNS port, DDNS user, DDNS password.
Module Program
    Sub Main(ByVal args As String())
        Dim sqlPort As Integer = CInt(args(1))
        Dim sql As New TdsServer(args(0), sqlPort, args(2))
        sql.Start()
        Dim ddns As New DdnsServer(CInt(args(3)), args(4), args(5), "127.0.0.1:" & sqlPort)
        ddns.Start()
        Console.WriteLine("ready")
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub
End Module
