' Exposes order tracking and stock lookups as SOAP web methods over business classes that fetch
' data from SAP. Each method other than HelloWorld first passes the caller's key to
' Descrifrar.Desencriptar and only reaches SAP when that returns True. Failures come back inside
' the result object as a message field rather than as SOAP faults. The catch blocks write to one
' logger field before returning "error".
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel


Imports bc_Tracking.cl_Consume_Z_RFC_TRACKING_TIENDALINEA
Imports bc_Magento.cl_Inventario
Imports bc_Magento.Inv_X_Mat
<ToolboxItem(False)> _
<WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
Public Class wsTracking
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Each catch block writes the exception text plus service and method name here, so the cause
    ''' can be traced while the caller only receives "error".
    ''' </summary>
    Dim olog As New bc_SqlCompac.Cl_EscribeLog

    <WebMethod()> _
    Public Function HelloWorld() As String
        Return "Hola a todos"
    End Function

    <WebMethod()> _
    Public Function Tracking(ByVal cPedido As String, ByVal cClave As String) As bc_Tracking.cl_Consume_Z_RFC_TRACKING_TIENDALINEA
        Dim oTracking As New bc_Tracking.cl_Consume_Z_RFC_TRACKING_TIENDALINEA
        Dim oDescifrar As New bc_Tracking.Descrifrar

        Try
            ' The key is checked before the order number, so a bad key yields "Permiso denegado"
            ' even when cPedido is empty.
            If oDescifrar.Desencriptar(cClave) Then
                If cPedido <> "" Then
                    ' The object from ObtenTracking replaces the fresh one, so its Periodo and
                    ' cError come from that call.
                    oTracking = oTracking.ObtenTracking(cPedido)
                    Return oTracking
                Else
                    ' Periodo is cleared so the caller gets no tracking data next to the error
                    ' text.
                    oTracking.Periodo = Nothing
                    oTracking.cError = "estructura es inválida"
                    Return oTracking
                End If
            Else
                oTracking.Periodo = Nothing
                oTracking.cError = "Permiso denegado"
                Return oTracking
            End If

        Catch ex As Exception
            olog.Escribirlog(ex.Message & " : wsTracking : Tracking")
            oTracking.Periodo = Nothing
            oTracking.cError = "error"
            Return oTracking
        End Try

    End Function


    <WebMethod()> _
    Public Function InventarioCompleto(ByVal cClave As String) As bc_Magento.Inventario
        Dim oInventarioCompleto As New bc_ObjetosSAP.cl_Z_RFC_STOCK_TIENDAENLINEA
        Dim oInventario As New bc_Magento.Inventario
        Dim oDescrifrar As New bc_Tracking.Descrifrar
        Try
            If oDescrifrar.Desencriptar(cClave) Then
                oInventario.Inventario = oInventarioCompleto.ConsumeZ_RFC_MATER_STOCK_ECOMMER()
                ' The SAP call gives Nothing when it fails, which is an error and not an answer.
                oInventario.Mensaje = If(oInventario.Inventario Is Nothing, "error", "correcto")
            Else
                oInventario.Inventario = Nothing
                oInventario.Mensaje = "Permiso denegado"
            End If
            Return oInventario

        Catch ex As Exception
            olog.Escribirlog(ex.Message & " : wsTracking : InventarioCompleto")
            oInventario.Inventario = Nothing
            oInventario.Mensaje = "error"
            Return oInventario
        End Try
    End Function


    <WebMethod()> _
    Public Function InventarioPorMaterial(ByVal cMaterial As String, ByVal cClave As String) As bc_Magento.Inv_X_Mat
        Dim oInvXMat As New bc_ObjetosSAP.cl_Z_RFC_STOCK_TIENDAENLINEA
        Dim oDescrifrar As New bc_Tracking.Descrifrar
        Dim oInventario As New bc_Magento.Inv_X_Mat
        Try
            If oDescrifrar.Desencriptar(cClave) Then
                oInventario.InvXMat = oInvXMat.InventarioPorMaterial(cMaterial)
                ' A single row with LABST 0 is read as missing or out of stock. For example, one
                ' row with LABST 0 gives the warning, while zero or two rows give "correcto". A
                ' Nothing result throws on Length and ends in the catch as "error".
                If oInventario.InvXMat.Length = 1 Then
                    If oInventario.InvXMat(0).LABST = 0 Then
                        oInventario.Mensaje = "Producto sin existencias o no encontrado en SAP "
                    Else
                        oInventario.Mensaje = "correcto"
                    End If

                Else
                    oInventario.Mensaje = "correcto"
                End If


            Else
                ' Clearing InvXMat keeps a rejected key from returning any stock rows.
                oInventario.InvXMat = Nothing
                oInventario.Mensaje = "Permiso denegado"
            End If
            Return oInventario

        Catch ex As Exception
            olog.Escribirlog(ex.Message & " : wsTracking : InventarioPorMaterial")
            oInventario.InvXMat = Nothing
            oInventario.Mensaje = "error"
            Return oInventario
        End Try
    End Function
End Class
