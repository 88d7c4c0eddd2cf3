Imports bc_ObjetosSAP
Imports bc_SqlCompac

''' <summary>
''' Calls the library functions that no program of the project calls and prints what they return.
''' Arguments: estado, método de pago, uso de CFDI and país, passed to the four lookups.
''' </summary>
Module Ejemplo
    Sub Main(args As String())
        Dim oConsultas As New cl_Consultas
        ' Padding with four empty strings makes valores(0) to valores(3) exist even when fewer
        ' than four arguments are given. For example, two arguments give six entries, and the last
        ' four are empty; arguments past the fourth are kept but never read.
        Dim valores() As String = args.Concat(Enumerable.Repeat("", 4)).ToArray()

        ' The result is a separate cl_Consultas that holds the service settings, or Nothing when
        ' they can't be read; EdixTests shows Nothing and one log line when no Magento user
        ' exists.
        Dim oParametros As cl_Consultas = oConsultas.ObtenParametrosServicio()
        If oParametros IsNot Nothing Then
            Console.WriteLine("PeriodicidadEnSegundos: " & oParametros.PeriodicidadEnSegundos)
            Console.WriteLine("espera: " & oParametros.espera)
            Console.WriteLine("PaqueteDeRegistros: " & oParametros.PaqueteDeRegistros)
            Console.WriteLine("UsuarioMagento: " & oParametros.UsuarioMagento)
            Console.WriteLine("UrlToken: " & oParametros.UrlToken)
            Console.WriteLine("UrlDeInventario: " & oParametros.UrlDeInventario)
        Else
            Console.WriteLine("ObtenParametrosServicio: Nothing (see Errores.log)")
        End If
        ' urls is called on oConsultas, not on oParametros; it returns the token URL and the
        ' inventory URL as two labelled lines.
        Console.WriteLine("urls: " & oConsultas.urls())

        Console.WriteLine("HoraProgramada: " & oConsultas.HoraProgramada())
        Console.WriteLine("ConsultarDias: " & oConsultas.ConsultarDias())
        Console.WriteLine("ConsultarMinutos: " & oConsultas.ConsultarMinutos())
        oConsultas.ActualizaFechaCorrida(Now.ToString("HH:mm:ss"))
        Console.WriteLine("ActualizaFechaCorrida, then ConsultarMinutos: " & oConsultas.ConsultarMinutos())

        ' A name that isn't found falls back as ConsultasTests asserts: DF for a state, empty text
        ' for payment and CFDI use, and MX for a country.
        Console.WriteLine("ObtenClaveDeEstado(" & valores(0) & "): " & oConsultas.ObtenClaveDeEstado(valores(0)))
        Console.WriteLine("MetodoDePago(" & valores(1) & "): " & oConsultas.MetodoDePago(valores(1)))
        Console.WriteLine("UsoFDI(" & valores(2) & "): " & oConsultas.UsoFDI(valores(2)))
        Console.WriteLine("ObtenClavePaisSAP(" & valores(3) & "): " & oConsultas.ObtenClavePaisSAP(valores(3)))

        ' The first row of the SAP parameters is printed column by column; Nothing comes back when
        ' tbl_parametrosSAP is empty.
        Dim dtSAP As DataTable = oConsultas.ObtenParametrosEdix()
        If dtSAP IsNot Nothing Then
            For Each columna As DataColumn In dtSAP.Columns
                Console.WriteLine("ObtenParametrosEdix " & columna.ColumnName & ": " & dtSAP.Rows(0)(columna).ToString)
            Next
        End If

        ' ObtenInventario turns the filled sample table into one entry per material, with its
        ' packing levels as JSON text.
        For Each oInventario In New cl_Z_RFC_STOCK_TIENDAENLINEA().ObtenInventario(New cl_ObjetrosSQL().DevuelveDataTable_Llena())
            Console.WriteLine("ObtenInventario " & oInventario.sku & ": qty=" & oInventario.qty & " " & oInventario.packing_type)
        Next
    End Sub
End Module
