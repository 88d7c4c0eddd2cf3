Imports System.Security.Cryptography

''' <summary>
''' The field initializer and the constructor run for each test, so every test gets a new service, a
''' fresh database and a freshly set key.
''' </summary>
Public Class WebServiceTests
    ReadOnly oServicio As New wsTracking.wsTracking
    ReadOnly cClave As String

    Public Sub New()
        NuevaBase()
        ' cClave is the encrypted credential that every web method except HelloWorld takes.
        cClave = Llave("llave de prueba", "clave123")
    End Sub

    ''' <summary>Sets the key in tbl_parametrosSAP and returns Clave encrypted as a caller does.</summary>
    Shared Function Llave(lave As String, clave As String) As String
        Ejecuta("UPDATE tbl_parametrosSAP SET Lave = @p0, Clave = @p1", lave, clave)
        ' TripleDES in ECB mode uses the 16-byte MD5 hash of the key's UTF-16 bytes as its key. It
        ' encrypts the ASCII bytes of clave with the provider's default padding, and the result is
        ' returned as Base64.
        Using des As New TripleDESCryptoServiceProvider With {.Mode = CipherMode.ECB,
                .Key = MD5.Create().ComputeHash(Text.Encoding.Unicode.GetBytes(lave))}
            Dim datos As Byte() = Text.Encoding.ASCII.GetBytes(clave)
            Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(datos, 0, datos.Length))
        End Using
    End Function

    <Fact>
    Public Sub HelloWorld_Saluda()
        Assert.Equal("Hola a todos", oServicio.HelloWorld())
    End Sub

    <Fact>
    Public Sub Tracking_DevuelveLosRenglonesDelPedido()
        DatosSAP("Z_RFC_TRACKING_TIENDALINEA", "I_TRACKING", "PEDIDO,FECHA,ESTATUS",
                 {"100", "2026-12-01", "Recibido"}, {"200", "2026-12-01", "Recibido"}, {"100", "2026-12-03", "Enviado"})

        ' Only the rows of order 100 come back, in file order, with cError empty.
        Dim oTracking = oServicio.Tracking("100", cClave)
        Assert.Equal("", oTracking.cError)
        Assert.Equal({"Recibido", "Enviado"}, oTracking.Periodo.Select(Function(p) p.ESTATUS))
        Assert.Equal("2026-12-03", oTracking.Periodo(1).FECHA)

        ' An unknown order, an empty order and a missing data file each give their own cError
        ' text.
        Assert.Equal("Pedido no encontrado", oServicio.Tracking("300", cClave).cError)
        Assert.Equal("estructura es inválida", oServicio.Tracking("", cClave).cError)
        File.Delete(Path.Combine(Base, "SAP", "Z_RFC_TRACKING_TIENDALINEA.xml"))
        Assert.Equal("error", oServicio.Tracking("100", cClave).cError)
    End Sub

    <Fact>
    Public Sub InventarioCompleto_UnaEntradaPorMaterial()
        ' Zero-padded numbers come back trimmed, as "000000000000618348" becomes "618348". The two
        ' rows of 618348 merge into one entry although they aren't adjacent.
        DatosSAP("Z_RFC_STOCK_TIENDAENLINEA", "I_STOCKS", ColumnasStock,
                 {"000000000000618348", "301", "PZA", "1", "1", "11.1", "11.2", "11.3", "11.4", "300"},
                 {"000000000000618349", "0", "ST", "1", "1", "1", "2", "3", "4", "0"},
                 {"000000000000618348", "102", "INN", "2", "2", "22.1", "22.2", "22.3", "22.4", "100"})

        Dim oInventario = oServicio.InventarioCompleto(cClave)
        Assert.Equal("correcto", oInventario.Mensaje)
        Assert.Equal({"618348", "618349"}, oInventario.Inventario.Select(Function(i) i.sku))
        ' qty is the PZA row's last column, 300, not its LABST of 301.
        Assert.Equal("300", oInventario.Inventario(0).qty)
        Assert.StartsWith("{""unit"":{""length"":11.1, ""width"":11.2, ""height"":11.3, ""weight"":11.4, ""qtyPair"":1, ""stock"":1},""inner"":{""length"":22.1,", oInventario.Inventario(0).packing_type)
        File.Delete(Path.Combine(Base, "SAP", "Z_RFC_STOCK_TIENDAENLINEA.xml"))
        ' When the RFC data file is missing, Mensaje is "error".
        Assert.Equal("error", oServicio.InventarioCompleto(cClave).Mensaje)
    End Sub

    <Fact>
    Public Sub InventarioPorMaterial_SinExistenciaLoDice()
        DatosSAP("Z_RFC_STOCK_XMATERIALTL", "I_STOCKS", ColumnasStock,
                 {"618348", "301", "PZA", "1", "1", "11.1", "11.2", "11.3", "11.4", "300"},
                 {"618348", "102", "INN", "2", "2", "22.1", "22.2", "22.3", "22.4", "100"},
                 {"618349", "0", "PZA", "1", "1", "1", "1", "1", "1", "0"})

        Dim oInvXMat = oServicio.InventarioPorMaterial("618348", cClave)
        Assert.Equal("correcto", oInvXMat.Mensaje)
        Assert.Equal(2, oInvXMat.InvXMat.Length)
        ' Zero stock and an unknown material give the same message, trailing space included.
        Assert.Equal("Producto sin existencias o no encontrado en SAP ", oServicio.InventarioPorMaterial("618349", cClave).Mensaje)
        Assert.Equal("Producto sin existencias o no encontrado en SAP ", oServicio.InventarioPorMaterial("999", cClave).Mensaje)
        File.Delete(Path.Combine(Base, "SAP", "Z_RFC_STOCK_XMATERIALTL.xml"))
        Assert.Equal("error", oServicio.InventarioPorMaterial("618348", cClave).Mensaje)
    End Sub

    <Fact>
    Public Sub ClaveEquivocada_PermisoDenegado()
        ' otra is encrypted under another key, and the row is then set back, so each method gets a
        ' credential that doesn't match.
        Dim otra As String = Llave("otra llave", "clave123")
        Llave("llave de prueba", "clave123")
        Assert.Equal("Permiso denegado", oServicio.Tracking("100", otra).cError)
        Assert.Equal("Permiso denegado", oServicio.InventarioCompleto(otra).Mensaje)
        Assert.Equal("Permiso denegado", oServicio.InventarioPorMaterial("618348", otra).Mensaje)
        ' An empty credential is also refused, and the answer's InvXMat is Nothing.
        Assert.Null(oServicio.InventarioPorMaterial("618348", "").InvXMat)
    End Sub
End Class
