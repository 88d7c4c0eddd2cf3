Imports System.Data.SqlServerCe
Imports bc_SqlCompac

''' <summary>cl_Consultas against the SQL Server stand-in, started here on its own SQLite data.</summary>
Public Class EdixTests
    Implements IDisposable

    ''' <summary>
    ''' Each test starts its own server in the constructor and stops it in Dispose.
    ''' </summary>
    ReadOnly oServidor As TdsServer.Servidor

    Public Sub New()
        NuevaBase()
        ' edix.db gets the bd_Edix schema, one Magento user and three URL rows keyed by kind; only
        ' the TOKEN and STOCK rows are expected back, so the OTRO row must be ignored.
        Dim edix As String = Base & "edix.db"
        File.Delete(edix)
        Using cn As New SqlCeConnection("Data Source=" & edix)
            cn.Open()
            Using cmd As New SqlCeCommand(File.ReadAllText(Path.Combine(Base, "bd_Edix.sql")) &
                    "INSERT INTO Tbl_Magento VALUES ('tienda', 'secreto');" &
                    "INSERT INTO Tbl_URLs VALUES ('http://tienda.test/token', 'TOKEN'), ('http://tienda.test/stock', 'STOCK'), ('http://tienda.test/otro', 'OTRO');", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The port is read only after Start and is written into CadenaEdix of the local database,
        ' which is how cl_Consultas reaches this server.
        oServidor = New TdsServer.Servidor(0, edix)
        oServidor.Start()
        Ejecuta("UPDATE Tbl_ParametrosSqlServer SET CadenaEdix = @p0", "Data Source=127.0.0.1," & oServidor.Port & ";User ID=edix;Password=x;Encrypt=False")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oServidor.Stop()
    End Sub

    <Fact>
    Public Sub ParametrosServicio_YUrls_DeAmbasBases()
        Dim oParametros As cl_Consultas = New cl_Consultas().ObtenParametrosServicio()
        ' The timing and batch values come from the local schema, and the user and URLs come from
        ' edix.db, so one call reads both databases.
        Assert.Equal(3600, oParametros.PeriodicidadEnSegundos)
        Assert.Equal(60, oParametros.espera)
        Assert.Equal(100, oParametros.PaqueteDeRegistros)
        Assert.Equal("tienda", oParametros.UsuarioMagento)
        Assert.Equal("secreto", oParametros.PasswordMagento)
        Assert.Equal("http://tienda.test/token", oParametros.UrlToken)
        Assert.Equal("http://tienda.test/stock", oParametros.UrlDeInventario)

        ' urls joins the two URLs with vbCrLf behind fixed labels.
        Assert.Equal("URL para Token : http://tienda.test/token" & vbCrLf & "URL para Inventario: http://tienda.test/stock", New cl_Consultas().urls())
    End Sub

    <Fact>
    Public Sub ParametrosServicio_SinUsuarioMagento_NadaYUnaLineaEnElLog()
        ' The log is emptied so that the single expected line can only come from this call.
        File.WriteAllText(ArchivoLog, "")
        Using cn As New SqlCeConnection("Data Source=" & Base & "edix.db")
            cn.Open()
            Call New SqlCeCommand("DELETE FROM Tbl_Magento", cn).ExecuteNonQuery()
        End Using

        Assert.Null(New cl_Consultas().ObtenParametrosServicio())
        ' The one log line ends with the class and method name joined by hyphens.
        Assert.EndsWith("-cl_Consultas-ObtenParametrosServicio", Assert.Single(File.ReadAllLines(ArchivoLog)))
    End Sub
End Class
