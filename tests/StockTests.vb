Imports bc_ObjetosSAP
Imports bc_SqlCompac

''' <summary>
''' Each test gets a fresh database from the schema.
''' </summary>
Public Class StockTests

    Public Sub New()
        NuevaBase()
    End Sub

    <Fact>
    Public Sub ObtenInventario_UnaEntradaPorMaterialConSusNiveles()
        ' The sample table's rows come out as one entry per material, ordered 618348, 618349,
        ' 618352.
        Dim inventario = New cl_Z_RFC_STOCK_TIENDAENLINEA().ObtenInventario(New cl_ObjetrosSQL().DevuelveDataTable_Llena())

        Assert.Equal({"618348", "618349", "618352"}, inventario.Select(Function(i) i.sku))
        ' Each packing_type holds the levels unit, inner, master and pallet, each with length,
        ' width, height, weight, qtyPair and stock. Decimals are written without trailing zeros,
        ' as 11.1.
        Assert.Equal("{""unit"":{""length"":11.1, ""width"":11.2, ""height"":11.3, ""weight"":11.4, ""qtyPair"":1, ""stock"":1}," &
                     """inner"":{""length"":22.1, ""width"":22.2, ""height"":22.3, ""weight"":22.4, ""qtyPair"":2, ""stock"":2}," &
                     """master"":{""length"":33.1, ""width"":33.2, ""height"":33.3, ""weight"":33.4, ""qtyPair"":3, ""stock"":3}," &
                     """pallet"":{""length"":44.1, ""width"":44.2, ""height"":44.3, ""weight"":44.4, ""qtyPair"":3, ""stock"":3}}", inventario(0).packing_type)
        ' Two MST rows of 618349 leave its master level at zero; 618352 has no pallet.
        Assert.Contains("""master"":{""length"":0, ""width"":0, ""height"":0, ""weight"":0, ""qtyPair"":0, ""stock"":0}", inventario(1).packing_type)
        Assert.Contains("""pallet"":{""length"":0, ""width"":0, ""height"":0, ""weight"":0, ""qtyPair"":0, ""stock"":0}}", inventario(2).packing_type)
    End Sub

    <Fact>
    Public Sub ObtenInventario_UnidadSinExistenciaYMaterialSinUnidad()
        Dim tabla As DataTable = New cl_ObjetrosSQL().DevuelveDataTable()
        ' ST with LABST 0 still counts as the unit: its stock is 1, but qtyPair is 0.
        tabla.Rows.Add("1", 0, "ST", 1, 1, 1.5D, 2D, 3D, 4D, 0)
        tabla.Rows.Add("2", 5, "INN", 6, 6, 1D, 1D, 1D, 1D, 5)
        tabla.Rows.Add("3", 7, "PZA", 1, 1, 1D, 1D, 1D, 1D, 7)
        tabla.Rows.Add("3", 7, "ST", 1, 1, 1D, 1D, 1D, 1D, 7)
        ' qty follows the unit row's last column. Material 1 gets "0" and material 3 gets "7",
        ' while material 2, with only an INN row and a LABST2 of 5, gets "0".
        Dim inventario = New cl_Z_RFC_STOCK_TIENDAENLINEA().ObtenInventario(tabla)

        ' The ST unit without stock pairs 0; material 2 has no unit and 3 has two, so theirs is zeros.
        Assert.Equal({"1", "2", "3"}, inventario.Select(Function(i) i.sku))
        Assert.StartsWith("{""unit"":{""length"":1.5, ""width"":2, ""height"":3, ""weight"":4, ""qtyPair"":0, ""stock"":1},", inventario(0).packing_type)
        Assert.Equal({"0", "0", "7"}, inventario.Select(Function(i) i.qty))
        Const SinUnidad As String = "{""unit"":{""length"":0, ""width"":0, ""height"":0, ""weight"":0, ""qtyPair"":0, ""stock"":0},"
        Assert.StartsWith(SinUnidad, inventario(1).packing_type)
        Assert.StartsWith(SinUnidad, inventario(2).packing_type)
    End Sub

    <Fact>
    Public Sub InventarioPorMaterial_LeeSAPODaUnRenglonVacio()
        DatosSAP("Z_RFC_STOCK_XMATERIALTL", "I_STOCKS", ColumnasStock,
                 {"618348", "301", "PZA", "1", "1", "11.1", "11.2", "11.3", "11.4", "300"},
                 {"618348", "102", "INN", "2", "2", "22.1", "22.2", "22.3", "22.4", "100"},
                 {"618349", "7", "PZA", "1", "1", "1", "1", "1", "1", "7"})
        Dim oStock As New cl_Z_RFC_STOCK_TIENDAENLINEA

        ' Only the two rows of 618348 come back, in file order; the row of 618349 is left out.
        Dim renglones = oStock.InventarioPorMaterial("618348")
        Assert.Equal(2, renglones.Length)
        Assert.Equal("618348", renglones(1).MATNR)
        Assert.Equal(102, renglones(1).LABST)
        Assert.Equal("INN", renglones(1).LRMEI)
        Assert.Equal(22.4D, renglones(1).NTGEW)
        Assert.Equal(100, renglones(1).LABST2)

        ' An unknown material gives one row rather than an empty array: its own number, unit PZA
        ' and zero stock.
        Dim vacio = Assert.Single(oStock.InventarioPorMaterial("999"))
        Assert.Equal("999", vacio.MATNR)
        Assert.Equal("PZA", vacio.LRMEI)
        Assert.Equal(0, vacio.LABST)
    End Sub
End Class
