Imports bc_SqlCompac

''' <summary>
''' xUnit builds a new instance for each test, so every test starts on a database freshly made from
''' the schema by NuevaBase.
''' </summary>
Public Class ConsultasTests
    Public Sub New()
        NuevaBase()
    End Sub

    <Fact>
    Public Sub Corridas_CuentanDiasMinutosYHoraProgramada()
        Dim oConsultas As New cl_Consultas
        ' Only the time part of FechaProgramada matters here. HoraProgramada returns it with a
        ' leading space and milliseconds, " 14:30:00.000", and the date part is dropped.
        Ejecuta("UPDATE tbl_Corridas SET UltimaCorrida = @p0, FechaProgramada = '2020-01-01 14:30:00'", Now.AddDays(-2).ToString("yyyy-MM-dd HH:mm:ss"))
        Assert.True(oConsultas.ConsultarDias())
        Assert.True(oConsultas.ConsultarMinutos())
        Assert.Equal(" 14:30:00.000", oConsultas.HoraProgramada())

        ' Recording a run now resets both counters, so neither days nor minutes have passed.
        oConsultas.ActualizaFechaCorrida(Now.ToString("HH:mm:ss"))
        Assert.False(oConsultas.ConsultarDias())
        Assert.False(oConsultas.ConsultarMinutos())
    End Sub

    <Fact>
    Public Sub Corridas_CuentanMedianochesYMinutosCruzados()
        Dim oConsultas As New cl_Consultas
        ' A run at 23:59 of yesterday is a day ago, though less than 24 hours have passed.
        Ejecuta("UPDATE tbl_Corridas SET UltimaCorrida = @p0", Today.AddMinutes(-1).ToString("yyyy-MM-dd HH:mm:ss"))
        ' ConsultarDias counts midnights crossed, while ConsultarMinutos needs more than 1440
        ' minute marks. One minute before today's midnight therefore gives true for days but false
        ' for minutes.
        Assert.True(oConsultas.ConsultarDias())
        Assert.False(oConsultas.ConsultarMinutos())
        ' 1441 minute marks crossed is past the day; 1440 is not. Both are read within one minute.
        If Now.Second > 55 Then Threading.Thread.Sleep(5000)
        ' Times are stored to the second. With the wait above, a minute mark can't fall between
        ' writing Now and reading it, which would shift the count by one and flip the 1441 and
        ' 1440 cases.
        Ejecuta("UPDATE tbl_Corridas SET UltimaCorrida = @p0", Now.AddMinutes(-1441).ToString("yyyy-MM-dd HH:mm:ss"))
        Assert.True(oConsultas.ConsultarMinutos())
        Ejecuta("UPDATE tbl_Corridas SET UltimaCorrida = @p0", Now.AddMinutes(-1440).ToString("yyyy-MM-dd HH:mm:ss"))
        Assert.False(oConsultas.ConsultarMinutos())
    End Sub

    <Fact>
    Public Sub Claves_DevuelvenLaClaveOSuValorPorOmision()
        Dim oConsultas As New cl_Consultas
        ' Each lookup table takes a pair of name and key, in that order.
        Ejecuta("INSERT INTO tbl_ClavesDeEstado VALUES ('Jalisco', 'JA')")
        Ejecuta("INSERT INTO tbl_MetDePago VALUES ('paypal', 'PP')")
        Ejecuta("INSERT INTO tbl_UsoCFDI VALUES ('Gastos en general', 'G03')")
        Ejecuta("INSERT INTO tbl_ClavePaises VALUES ('US', 'USA')")

        Assert.Equal("JA", oConsultas.ObtenClaveDeEstado("JALISCO"))
        Assert.Equal("PP", oConsultas.MetodoDePago("paypal"))
        Assert.Equal("G03", oConsultas.UsoFDI("Gastos en general"))
        Assert.Equal("USA", oConsultas.ObtenClavePaisSAP("US"))
        ' The fresh schema ships one SAP parameter row whose NAME is SAP.
        Assert.Equal("SAP", oConsultas.ObtenParametrosEdix()(0).Item("NAME"))

        ' The state row stored as 'Jalisco' is found when asked as "JALISCO" but not as "Jalisco";
        ' the latter, like Nothing, gives the default DF.
        Assert.Equal("DF", oConsultas.ObtenClaveDeEstado("Jalisco"))
        Assert.Equal("DF", oConsultas.ObtenClaveDeEstado(Nothing))
        Assert.Equal("", oConsultas.MetodoDePago("efectivo"))
        Assert.Equal("", oConsultas.UsoFDI(Nothing))
        Assert.Equal("MX", oConsultas.ObtenClavePaisSAP("ZZ"))
        ' With no rows left, ObtenParametrosEdix returns Nothing rather than an empty table.
        Ejecuta("DELETE FROM tbl_parametrosSAP")
        Assert.Null(oConsultas.ObtenParametrosEdix())
    End Sub

    <Fact>
    Public Sub EscribeLog_AgregaLineasConYSinHora()
        ' Both log calls append: Escribirlog prefixes a date, a time and " -> ", while Mensaje
        ' writes the text alone.
        File.Delete(ArchivoLog)
        Dim oLog As New Cl_EscribeLog
        oLog.Escribirlog("primera")
        oLog.Mensaje("segunda")
        Dim lineas() As String = File.ReadAllLines(ArchivoLog)
        Assert.Equal(2, lineas.Length)
        Assert.Matches("^\d\d-\d\d-\d{4} \d\d:\d\d:\d\d -> primera$", lineas(0))
        Assert.Equal("segunda", lineas(1))

        ' A folder in the log's place makes every write fail; the calls still return.
        File.Delete(ArchivoLog)
        ' The test passes only if both calls absorb the write failure; the Finally removes the
        ' folder so later tests can create the file again.
        Directory.CreateDirectory(ArchivoLog)
        Try
            oLog.Escribirlog("tercera")
            oLog.Mensaje("cuarta")
        Finally
            Directory.Delete(ArchivoLog)
        End Try
    End Sub
End Class
