' Reads material stock from SAP through the SAP .NET Connector and turns it into objects for the
' online store. ConsumeZ_RFC_MATER_STOCK_ECOMMER pulls the full stock table into a DataTable and
' passes it to ObtenInventario. ObtenInventario collapses the rows into one cl_Inventario per
' material, carrying the sku, the quantity and a JSON packing description. InventarioPorMaterial
' queries a single material and returns the raw rows, or a zero placeholder when SAP returns none.
' Each method fetches connection settings on every call and logs exceptions instead of throwing
' them.
Imports bc_Magento
Imports bc_SqlCompac
Imports bc_Tracking
Imports SAP.Middleware.Connector
Public Class cl_Z_RFC_STOCK_TIENDAENLINEA
    ''' <summary>
    ''' Shared log writer; each method writes its caught exception message here, tagged with class
    ''' and method name, instead of rethrowing.
    ''' </summary>
    Private oLogs As New Cl_EscribeLog

    ''' <summary>
    ''' Copies every I_STOCKS row into the table from DevuelveDataTable, then hands that table to
    ''' ObtenInventario; any failure in connecting, calling or converting returns Nothing.
    ''' </summary>
    Public Function ConsumeZ_RFC_MATER_STOCK_ECOMMER() As cl_Inventario()
        Dim osql As New cl_ObjetrosSQL
        Dim DtInventario As Data.DataTable
        Dim oParaSAP As New bc_Tracking.cl_ParametrosSAP
        Dim _oParameters As New RfcConfigParameters

        oLogs.Escribirlog("Proceso Z_RFC_MATER_STOCK_ECOMMER")


        ' The loop below assumes this table has the MATNR, LABST, LRMEI, UMREZ, UMREN, LAENG,
        ' BREIT, HOEHE, NTGEW and LABST2 columns; assigning to a missing column throws.
        DtInventario = osql.DevuelveDataTable

        Try
            _oParameters = oParaSAP.oObtenRfcConfigParameters

            Dim dest = RfcDestinationManager.GetDestination(_oParameters)
            Dim myFunc As IRfcFunction = dest.Repository.CreateFunction("Z_RFC_STOCK_TIENDAENLINEA")
            ' No parameters are set before the call, so the function returns all stock in its
            ' I_STOCKS table.
            myFunc.Invoke(dest)

            Dim Stocks As IRfcTable = myFunc.GetTable("I_STOCKS")

            Dim contados As Long = 0
            For contados = 0 To Stocks.RowCount - 1
                Dim newRenglon As Data.DataRow = DtInventario.NewRow

                ' CInt followed by CStr drops leading zeros, e.g. "000000000000012345" becomes
                ' "12345"; a non-numeric value, or one beyond Integer range, throws and the whole
                ' call returns Nothing.
                newRenglon.Item("MATNR") = CStr(CInt(Stocks(contados).GetValue("MATNR")))
                newRenglon.Item("LABST") = CInt(Stocks(contados).GetValue("LABST"))
                ' SAP's MEINH field is stored under the LRMEI column, which ObtenInventario
                ' filters on.
                newRenglon.Item("LRMEI") = CStr(Stocks(contados).GetValue("MEINH"))
                newRenglon.Item("UMREZ") = CStr(Stocks(contados).GetValue("UMREZ"))
                newRenglon.Item("UMREN") = CStr(Stocks(contados).GetValue("UMREN"))
                newRenglon.Item("LAENG") = Convert.ToDecimal(Stocks(contados).GetValue("LAENG"))
                newRenglon.Item("BREIT") = Convert.ToDecimal(Stocks(contados).GetValue("BREIT"))
                newRenglon.Item("HOEHE") = Convert.ToDecimal(Stocks(contados).GetValue("HOEHE"))
                newRenglon.Item("NTGEW") = Convert.ToDecimal(Stocks(contados).GetValue("NTGEW"))
                newRenglon.Item("LABST2") = CInt(Stocks(contados).GetValue("LABST2"))

                DtInventario.Rows.Add(newRenglon)
            Next
            DtInventario.TableName = "dtInventario"

            Dim aID() As cl_Inventario = ObtenInventario(DtInventario)

            Return aID

        Catch ex As Exception

            oLogs.Escribirlog(ex.Message & " : cl_Z_RFC_STOCK_TIENDAENLINEA : ConsumeZ_RFC_MATER_STOCK_ECOMMER")

            Return Nothing

        End Try
    End Function
    ''' <summary>
    ''' Produces one cl_Inventario per distinct MATNR; returns Nothing for an empty table and the
    ''' partial array if an exception occurs.
    ''' </summary>
    Public Function ObtenInventario(dtInventario As Data.DataTable) As cl_Inventario()
        Dim Inventario() As cl_Inventario

        Try

            ' Sorting makes the rows of each material adjacent, which the group-skipping loop at
            ' the end relies on; ToTable materialises that order as a new table.
            dtInventario.DefaultView.Sort = "MATNR ASC"

            Dim dtInorder As New Data.DataTable
            dtInorder = dtInventario.DefaultView.ToTable

            Dim renglon As Integer = 0

            For temporal = 0 To dtInorder.Rows.Count - 1
                Dim MATNR As String = dtInorder(temporal).Item("MATNR")

                ' Each filter scans the whole table for the current material; PZA and ST both
                ' count as the piece unit. Rows built by ConsumeZ_RFC_MATER_STOCK_ECOMMER hold
                ' digit-only MATNR values inside the quoted expression.
                Dim foundRowsPZA As Data.DataRow() = dtInorder.Select("MATNR = '" & dtInorder(temporal).Item("MATNR") & "' AND LRMEI IN  ('PZA', 'ST')")
                Dim foundRowsINN As Data.DataRow() = dtInorder.Select("MATNR = '" & dtInorder(temporal).Item("MATNR") & "' AND LRMEI = 'INN'")
                Dim foundRowsMST As Data.DataRow() = dtInorder.Select("MATNR = '" & dtInorder(temporal).Item("MATNR") & "' AND LRMEI = 'MST'")
                Dim foundRowsTRM As Data.DataRow() = dtInorder.Select("MATNR = '" & dtInorder(temporal).Item("MATNR") & "' AND LRMEI = 'TRM'")

                Dim unit As String
                ' The unit block is filled only when exactly one piece row exists; zero or several
                ' give all zeros. With one row, qtyPair is UMREZ when LABST is positive and 0
                ' otherwise, while stock is UMREZ either way. The leading brace opens the object
                ' that the pallet fragment closes.
                Select Case foundRowsPZA.Length
                    Case 1
                        If foundRowsPZA(0)("LABST") > 0 Then
                            unit = "{""unit"":{""length"":" & foundRowsPZA(0)("LAENG").ToString & ", ""width"":" & foundRowsPZA(0)("BREIT").ToString & ", ""height"":" & foundRowsPZA(0)("HOEHE").ToString & ", ""weight"":" & foundRowsPZA(0)("NTGEW").ToString & ", ""qtyPair"":" & foundRowsPZA(0)("UMREZ").ToString & ", ""stock"":" & foundRowsPZA(0)("UMREZ").ToString & "},"
                        Else
                            unit = "{""unit"":{""length"":" & foundRowsPZA(0)("LAENG").ToString & ", ""width"":" & foundRowsPZA(0)("BREIT").ToString & ", ""height"":" & foundRowsPZA(0)("HOEHE").ToString & ", ""weight"":" & foundRowsPZA(0)("NTGEW").ToString & ", ""qtyPair"":0, ""stock"":" & foundRowsPZA(0)("UMREZ").ToString & "},"
                        End If
                    Case Else
                        unit = "{""unit"":{""length"":0, ""width"":0, ""height"":0, ""weight"":0, ""qtyPair"":0, ""stock"":0},"
                End Select
                Dim inner As String
                ' Inner, master and pallet follow one rule: exactly one matching row fills length,
                ' width, height, weight, and UMREZ for both qtyPair and stock; otherwise every
                ' field is 0.
                If foundRowsINN.Length = 1 Then
                    inner = """inner"":{""length"":" & foundRowsINN(0)("LAENG").ToString & ", ""width"":" & foundRowsINN(0)("BREIT").ToString & ", ""height"":" & foundRowsINN(0)("HOEHE").ToString & ", ""weight"":" & foundRowsINN(0)("NTGEW").ToString & ", ""qtyPair"":" & foundRowsINN(0)("UMREZ").ToString & ", ""stock"":" & foundRowsINN(0)("UMREZ").ToString & "},"
                Else
                    inner = """inner"":{""length"":0, ""width"":0, ""height"":0, ""weight"":0, ""qtyPair"":0, ""stock"":0},"
                End If

                Dim master As String
                If foundRowsMST.Length = 1 Then
                    master = """master"":{""length"":" & foundRowsMST(0)("LAENG").ToString & ", ""width"":" & foundRowsMST(0)("BREIT").ToString & ", ""height"":" & foundRowsMST(0)("HOEHE").ToString & ", ""weight"":" & foundRowsMST(0)("NTGEW").ToString & ", ""qtyPair"":" & foundRowsMST(0)("UMREZ").ToString & ", ""stock"":" & foundRowsMST(0)("UMREZ").ToString & "},"
                Else
                    master = """master"":{""length"":0, ""width"":0, ""height"":0, ""weight"":0, ""qtyPair"":0, ""stock"":0},"

                End If
                Dim pallet As String
                If foundRowsTRM.Length = 1 Then
                    ' The trailing "}}" closes both the pallet object and the outer object opened
                    ' in the unit fragment.
                    pallet = """pallet"":{""length"":" & foundRowsTRM(0)("LAENG").ToString & ", ""width"":" & foundRowsTRM(0)("BREIT").ToString & ", ""height"":" & foundRowsTRM(0)("HOEHE").ToString & ", ""weight"":" & foundRowsTRM(0)("NTGEW").ToString & ", ""qtyPair"":" & foundRowsTRM(0)("UMREZ").ToString & ", ""stock"":" & foundRowsTRM(0)("UMREZ").ToString & "}}"

                Else
                    pallet = """pallet"":{""length"":0, ""width"":0, ""height"":0, ""weight"":0, ""qtyPair"":0, ""stock"":0}}"

                End If

                ' The array grows by one element per material group.
                ReDim Preserve Inventario(renglon)
                Inventario(renglon) = New cl_Inventario
                Inventario(renglon).sku = dtInorder(temporal).Item("MATNR").ToString
                ' This reads the first PZA/ST row. A material without one has no stock to sell.
                Inventario(renglon).qty = If(foundRowsPZA.Length > 0, foundRowsPZA(0)("LABST2").ToString, "0")
                ' Concatenating the four fragments in this order yields a single JSON object with
                ' unit, inner, master and pallet keys.
                Inventario(renglon).packing_type = unit & inner & master & pallet
                renglon += 1
                ' Finds the last row of the current material by scanning to the first differing
                ' MATNR and stepping back one; if none differs the group runs to the end.
                ' Assigning it to temporal makes Next move to the next material. Example: MATNR
                ' 10, 10, 10, 25 gives ultimo 2 at temporal 0, so the next pass starts at row 3.
                Dim ultimo As Integer = dtInorder.Rows.Count - 1
                For MATNR2 = temporal To dtInorder.Rows.Count - 1
                    If Not (MATNR = dtInorder(MATNR2).Item("MATNR")) Then
                        ultimo = MATNR2 - 1
                        Exit For
                    End If
                Next
                temporal = ultimo
            Next


            Return Inventario
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & " : cl_Z_RFC_STOCK_TIENDAENLINEA : ObtenInventario")
            ' Returns whatever was built before the failure, which may be Nothing.
            Return Inventario


        End Try
    End Function
    ''' <summary>
    ''' Queries one material and maps each SAP row straight to an Inventario_X_Material, without
    ''' grouping or JSON; returns Nothing if anything throws.
    ''' </summary>
    Function InventarioPorMaterial(cMaterial As String) As bc_Magento.Inventario_X_Material()
        Dim osql As New cl_ObjetrosSQL
        Dim DtInventario As Data.DataTable
        Dim oParaSAP As New bc_Tracking.cl_ParametrosSAP
        Dim _oParameters As New RfcConfigParameters
        Dim aPedidosTemp() As bc_Magento.Inventario_X_Material
        Dim contados As Long


        oLogs.Escribirlog("Proceso InventarioPorMaterial")


        DtInventario = osql.DevuelveDataTable

        Try
            _oParameters = oParaSAP.oObtenRfcConfigParameters

            Dim dest = RfcDestinationManager.GetDestination(_oParameters)
            Dim myFunc As IRfcFunction = dest.Repository.CreateFunction("Z_RFC_STOCK_XMATERIALTL")
            ' The material number is passed exactly as given by the caller.
            myFunc.SetValue("P_MATNR", cMaterial)


            myFunc.Invoke(dest)

            Dim Stocks As IRfcTable = myFunc.GetTable("I_STOCKS")

            If Stocks.RowCount > 0 Then

                For contados = 0 To Stocks.RowCount - 1
                    ReDim Preserve aPedidosTemp(contados)
                    aPedidosTemp(contados) = New Inventario_X_Material()
                    ' Same field mapping as the bulk method, including MEINH stored as LRMEI.
                    aPedidosTemp(contados).MATNR = CInt(Stocks(contados).GetValue("MATNR"))
                    aPedidosTemp(contados).LABST = CInt(Stocks(contados).GetValue("LABST"))
                    aPedidosTemp(contados).LRMEI = CStr(Stocks(contados).GetValue("MEINH"))
                    aPedidosTemp(contados).UMREZ = CStr(Stocks(contados).GetValue("UMREZ"))
                    aPedidosTemp(contados).UMREN = CStr(Stocks(contados).GetValue("UMREN"))
                    aPedidosTemp(contados).LAENG = Convert.ToDecimal(Stocks(contados).GetValue("LAENG"))
                    aPedidosTemp(contados).BREIT = Convert.ToDecimal(Stocks(contados).GetValue("BREIT"))
                    aPedidosTemp(contados).HOEHE = Convert.ToDecimal(Stocks(contados).GetValue("HOEHE"))
                    aPedidosTemp(contados).NTGEW = Convert.ToDecimal(Stocks(contados).GetValue("NTGEW"))
                    aPedidosTemp(contados).LABST2 = CInt(Stocks(contados).GetValue("LABST2"))

                Next
            Else
                ' contados is never assigned on this path, so it is still 0 and the result is a
                ' one-element array holding a zero-stock PZA entry for the requested material.
                ReDim Preserve aPedidosTemp(contados)
                aPedidosTemp(contados) = New Inventario_X_Material()
                aPedidosTemp(contados).MATNR = cMaterial
                aPedidosTemp(contados).LABST = 0
                aPedidosTemp(contados).LRMEI = "PZA"
                aPedidosTemp(contados).UMREZ = "0"
                aPedidosTemp(contados).UMREN = "0"
                aPedidosTemp(contados).LAENG = 0
                aPedidosTemp(contados).BREIT = 0
                aPedidosTemp(contados).HOEHE = 0
                aPedidosTemp(contados).NTGEW = 0
                aPedidosTemp(contados).LABST2 = 0
            End If

            Return aPedidosTemp

        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & " : cl_Z_RFC_STOCK_TIENDAENLINEA : InventarioPorMaterial")
            ' Exit Function without assigning a result returns Nothing to the caller.
            Exit Function

        End Try
    End Function


End Class
