' Reads service settings and lookup codes from two stores: a local SQL Server Compact file next to
' the executable, and a SQL Server database whose connection string is kept in that local file.
' Each method opens its own connection, fills a DataTable, closes it again and returns a value
' from the first row. Errors are written to the log through Cl_EscribeLog. A Function that then
' reaches its end returns the type's default: Nothing for String and DataTable, False for Boolean.
' ObtenParametrosServicio chains both stores, and the run-time checks read and write the last-run
' timestamp in tbl_Corridas.
Imports System.Data.SqlServerCe
Imports System.Data.SqlClient

Public Class cl_Consultas

    ''' <summary>
    ''' These properties are filled only by ObtenParametrosServicio, and only on the new instance it
    ''' returns, never on Me.
    ''' </summary>
    Public Property PeriodicidadEnSegundos As Integer
    Public Property espera As Integer
    Public Property CadenaSQL As String
    Public Property UsuarioMagento As String
    Public Property PasswordMagento As String
    Public Property UrlToken As String
    Public Property UrlDeInventario As String
    Public Property PaqueteDeRegistros As Integer

    ''' <summary>
    ''' A single logger shared by every method of the instance; each failure adds the method tag to
    ''' the message.
    ''' </summary>
    Dim oLogs As New Cl_EscribeLog

    ''' <summary>
    ''' Reads the local settings first, then uses the connection string found there to read
    ''' credentials from SQL Server, and finally fetches both URLs. Any failure on the way returns
    ''' Nothing instead of a half-filled object.
    ''' </summary>
    Public Function ObtenParametrosServicio() As bc_SqlCompac.cl_Consultas
        Dim cn As New SqlCeConnection
        Dim objParametros As New cl_Consultas
        Dim cnCadena As New SqlConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtParametros As New DataTable
            Dim dtaParametros As New SqlCeDataAdapter
            dtaParametros = New SqlCeDataAdapter("SELECT * FROM Tbl_ParametrosSqlServer", cn)
            dtaParametros.Fill(DtParametros)
            cn.Close()

            If DtParametros.Rows.Count > 0 Then
                ' Only row 0 is read. The values are converted implicitly, so a DBNull column
                ' throws here and the whole call returns Nothing.
                objParametros.PeriodicidadEnSegundos = DtParametros(0).Item("PeriodicidadEnSegundos")
                objParametros.espera = DtParametros(0).Item("EsperaEnSegundos")
                objParametros.CadenaSQL = DtParametros(0).Item("CadenaEdix")
                objParametros.PaqueteDeRegistros = DtParametros(0).Item("PaqueteDeRegistros")
            End If

            ' If the local table had no rows, CadenaSQL is still Nothing, so the Open below fails
            ' and is logged.
            cnCadena.ConnectionString = objParametros.CadenaSQL
            cnCadena.Open()

            Dim DtCadena1 As New DataTable
            Dim dtaCadena As New SqlDataAdapter
            dtaCadena = New SqlDataAdapter("SELECT * FROM Tbl_Magento", cnCadena)
            dtaCadena.Fill(DtCadena1)
            cnCadena.Close()

            ' Row 0 is indexed without a count check, so an empty Tbl_Magento throws and the
            ' method returns Nothing.
            objParametros.UsuarioMagento = DtCadena1(0).Item("UsuarioMagento")
            objParametros.PasswordMagento = DtCadena1(0).Item("PasswordMagento")
            ' Both helpers catch their own errors and return Nothing, so the object can come back
            ' with empty URLs. They also re-read CadenaEdix from the local file instead of using
            ' CadenaSQL.
            objParametros.UrlToken = ObtenurlDeToken()
            objParametros.UrlDeInventario = urlDeConsumo()

            Return objParametros
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ObtenParametrosServicio")
            Return Nothing
        Finally
            ' The Finally runs even after the early Close calls; closing an already closed
            ' connection has no effect.
            cn.Close()
            cnCadena.Close()
        End Try
    End Function

    ''' <summary>
    ''' DATEDIFF with dd counts midnights crossed, not whole days. A last run at 23:50 checked at
    ''' 00:10 gives 1 and returns True after only 20 minutes. No row or an error gives False.
    ''' </summary>
    Public Function ConsultarDias() As Boolean

        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtFechas As New DataTable
            Dim dtafechas As New SqlCeDataAdapter
            dtafechas = New SqlCeDataAdapter("SELECT DATEDIFF( dd,[UltimaCorrida] , GetDate()) as Dias, DATEDIFF( mi,[UltimaCorrida] ,   GetDate()) as Minutos FROM tbl_Corridas", cn)
            dtafechas.Fill(DtFechas)
            cn.Close()
            If DtFechas.Rows.Count > 0 Then
                If DtFechas(0).Item("Dias") > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ConsultarFechaHora")
        Finally
            cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Uses elapsed minutes instead of calendar days: 1441 minutes returns True, while exactly 1440
    ''' returns False. No row or an error gives False.
    ''' </summary>
    Public Function ConsultarMinutos() As Boolean

        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtFechas As New DataTable
            Dim dtafechas As New SqlCeDataAdapter
            dtafechas = New SqlCeDataAdapter("SELECT DATEDIFF( dd,[UltimaCorrida] , GetDate()) as Dias, DATEDIFF( mi,[UltimaCorrida] ,   GetDate()) as Minutos FROM tbl_Corridas", cn)
            dtafechas.Fill(DtFechas)
            cn.Close()
            If DtFechas.Rows.Count > 0 Then
                If DtFechas(0).Item("Minutos") > 1440 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ConsultarFechaHora")
        Finally
            cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Style 120 renders as yyyy-mm-dd hh:mi:ss. SUBSTRING from position 11 with length 10 keeps
    ''' the separating space plus the time, so 14:30:00 comes back as " 14:30:00.000" with a leading
    ''' space.
    ''' </summary>
    Public Function HoraProgramada() As String

        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtFechas As New DataTable
            Dim dtafechas As New SqlCeDataAdapter
            dtafechas = New SqlCeDataAdapter("select SUBSTRING(CONVERT(nvarchar(20), FechaProgramada, 120),11,10)  + '.000' AS HorasMinutos FROM tbl_Corridas", cn)
            dtafechas.Fill(DtFechas)
            cn.Close()
            If DtFechas.Rows.Count > 0 Then
                Return DtFechas(0).Item("HorasMinutos").ToString
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-HoraProgramada")
        Finally
            cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' The column is upper-cased but the parameter is not, so callers must pass upper-case text. A
    ''' Nothing argument becomes "". No match returns "DF", and an error returns Nothing.
    ''' </summary>
    Public Function ObtenClaveDeEstado(ByVal sEstado As String) As String

        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtClaves As New DataTable
            Dim dtaClaves As New SqlCeDataAdapter
            dtaClaves = New SqlCeDataAdapter("select * from tbl_ClavesDeEstado where UPPER(Estado) =  @Estado", cn)
            dtaClaves.SelectCommand.Parameters.AddWithValue("@Estado", If(sEstado, ""))
            dtaClaves.Fill(DtClaves)
            cn.Close()
            If DtClaves.Rows.Count > 0 Then
                Return DtClaves(0).Item("Clave")
            Else
                Return "DF"
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ObtenClaveDeEstado")
        Finally
            cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Exact match on the column. A Nothing argument becomes "". No match returns "", and an error
    ''' returns Nothing.
    ''' </summary>
    Public Function MetodoDePago(ByVal sMedPagoMadketing As String) As String

        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtClaves As New DataTable
            Dim dtaClaves As New SqlCeDataAdapter
            dtaClaves = New SqlCeDataAdapter("select * from tbl_MetDePago where ClavesMadketing =  @ClavesMadketing", cn)
            dtaClaves.SelectCommand.Parameters.AddWithValue("@ClavesMadketing", If(sMedPagoMadketing, ""))
            dtaClaves.Fill(DtClaves)
            cn.Close()
            If DtClaves.Rows.Count > 0 Then
                Return DtClaves(0).Item("Clave")
            Else
                Return ""
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-MetodoDePago")
        Finally
            cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Matches by exact description text and returns its Clave. No match returns "", and an error
    ''' returns Nothing.
    ''' </summary>
    Public Function UsoFDI(ByVal sCFDI As String) As String

        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtClaves As New DataTable
            Dim dtaClaves As New SqlCeDataAdapter
            dtaClaves = New SqlCeDataAdapter("select * from tbl_UsoCFDI where Descripcion =  @Descripcion", cn)
            dtaClaves.SelectCommand.Parameters.AddWithValue("@Descripcion", If(sCFDI, ""))
            dtaClaves.Fill(DtClaves)
            cn.Close()
            If DtClaves.Rows.Count > 0 Then
                Return DtClaves(0).Item("Clave")
            Else
                Return ""
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-UsoFDI")
        Finally
            cn.Close()
        End Try
    End Function


    ''' <summary>
    ''' There is no WHERE clause, so every row of TBL_CORRIDAS is updated. The value is today's date
    ''' as yyyy-MM-dd, a space, then strHoras exactly as given. Returns True on success and False
    ''' after a logged error.
    ''' </summary>
    Public Function ActualizaFechaCorrida(ByVal strHoras As String) As Boolean

        Dim cn As New SqlCeConnection
        Dim cmd As New SqlCeCommand

        cn = ConectaBD()

        Try
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "UPDATE TBL_CORRIDAS SET UltimaCorrida = @UltimaCorrida"
            cmd.Parameters.AddWithValue("@UltimaCorrida", Now.ToString("yyyy-MM-dd") & " " & strHoras)

            cn.Open()
            cmd.ExecuteNonQuery()
            cn.Close()
            Return True

        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ActualizaFechaCorrida")
        Finally
            cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns the whole tbl_parametrosSAP table, or Nothing when it is empty or the query fails.
    ''' </summary>
    Public Function ObtenParametrosEdix() As DataTable

        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtParametros As New DataTable
            Dim dtaParametros As New SqlCeDataAdapter
            dtaParametros = New SqlCeDataAdapter("SELECT * FROM tbl_parametrosSAP", cn)
            dtaParametros.Fill(DtParametros)
            cn.Close()

            If DtParametros.Rows.Count > 0 Then
                Return DtParametros
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ObtenParametrosEdix")
        Finally
            cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Builds a new, unopened connection to the .sdf file in the application's base directory. Each
    ''' caller opens and closes its own instance.
    ''' </summary>
    Public Function ConectaBD() As SqlCeConnection
        Dim compacConnection As New SqlCeConnection

        Try
            compacConnection.ConnectionString = "Data Source=" &
                System.AppDomain.CurrentDomain.BaseDirectory & "bd_OrdenInventario.sdf" &
                ";Password=" & "YOUR_DB_PASSWORD" & ";Persist Security Info=False"

            Return compacConnection
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ConectaBD")
        End Try
    End Function

    ''' <summary>
    ''' No match returns "MX" and a Nothing argument becomes "". An error returns Nothing.
    ''' </summary>
    Public Function ObtenClavePaisSAP(ByVal sClaveMarketing As String) As String

        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtParametros As New DataTable
            Dim dtaParametros As New SqlCeDataAdapter
            dtaParametros = New SqlCeDataAdapter("SELECT * FROM tbl_ClavePaises where ClaveMadkting = @ClaveMadkting", cn)
            dtaParametros.SelectCommand.Parameters.AddWithValue("@ClaveMadkting", If(sClaveMarketing, ""))
            dtaParametros.Fill(DtParametros)
            cn.Close()

            If DtParametros.Rows.Count > 0 Then
                Return DtParametros(0).Item("ClaveSAP")
            Else
                Return "MX"
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ObtenClavePaisSAP")
        Finally
            cn.Close()
        End Try

    End Function


    ''' <summary>
    ''' Sorting by Metodo puts STOCK in row 0 and TOKEN in row 1. If only one of them exists,
    ''' Nothing is returned.
    ''' </summary>
    Public Function urls() As String

        Dim cn As New SqlConnection

        ' ObtenCadenaSQL_SERVER yields "" or Nothing when the local store fails. The Open inside
        ' the Try then throws, is logged here, and the method returns Nothing.
        cn.ConnectionString = ObtenCadenaSQL_SERVER()

        Try
            cn.Open()
            Dim DtParametros As New DataTable
            Dim dtaParametros As New SqlDataAdapter
            dtaParametros = New SqlDataAdapter("SELECT URL FROM Tbl_URLs where Metodo in( 'STOCK', 'TOKEN' ) order by Metodo", cn)
            dtaParametros.Fill(DtParametros)
            cn.Close()

            ' Both rows must exist. The result is display text on two lines, not a value to parse.
            If DtParametros.Rows.Count > 1 Then
                Return "URL para Token : " & DtParametros(1)(0).ToString() & vbCrLf &
                    "URL para Inventario: " & DtParametros(0)(0).ToString()

            Else
                Return Nothing
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ObtenParametrosEdix")
        Finally
            cn.Close()
        End Try

    End Function

    Public Function urlDeConsumo() As String

        Dim cn As New SqlConnection

        cn.ConnectionString = ObtenCadenaSQL_SERVER()

        Try
            cn.Open()
            Dim DtParametros As New DataTable
            Dim dtaParametros As New SqlDataAdapter
            ' With no ORDER BY, if several STOCK rows exist the one returned is whichever the
            ' server lists first.
            dtaParametros = New SqlDataAdapter("SELECT URL FROM Tbl_URLs where Metodo in( 'STOCK' ) ", cn)
            dtaParametros.Fill(DtParametros)
            cn.Close()

            If DtParametros.Rows.Count > 0 Then

                Return DtParametros(0)(0).ToString()
            Else
                Return Nothing
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ObtenParametrosEdix")
        Finally
            cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Item(0) is an Object converted implicitly to String on return, so a DBNull URL throws and
    ''' the method returns Nothing.
    ''' </summary>
    Public Function ObtenurlDeToken() As String

        Dim cn As New SqlConnection

        cn.ConnectionString = ObtenCadenaSQL_SERVER()

        Try
            cn.Open()
            Dim DtParametros As New DataTable
            Dim dtaParametros As New SqlDataAdapter
            dtaParametros = New SqlDataAdapter("SELECT URL FROM Tbl_URLs where Metodo = 'TOKEN'", cn)
            dtaParametros.Fill(DtParametros)
            cn.Close()

            If DtParametros.Rows.Count > 0 Then

                Return DtParametros(0).Item(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ObtenParametrosEdix")
        Finally
            cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Reads the same CadenaEdix column as ObtenParametrosServicio. Returns "" when the table is
    ''' empty and Nothing after a logged error. The three URL methods use it as their SQL Server
    ''' connection string.
    ''' </summary>
    Public Function ObtenCadenaSQL_SERVER() As String
        Dim cn As New SqlCeConnection
        cn = ConectaBD()
        Try
            cn.Open()
            Dim DtParametros As New DataTable
            Dim dtaParametros As New SqlCeDataAdapter
            dtaParametros = New SqlCeDataAdapter("SELECT CadenaEdix FROM Tbl_ParametrosSqlServer", cn)
            dtaParametros.Fill(DtParametros)
            cn.Close()

            If DtParametros.Rows.Count > 0 Then
                Return DtParametros(0).Item("CadenaEdix")
            Else
                Return ""
            End If
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "-cl_Consultas-ObtenClavePaisSAP")
        Finally
            cn.Close()
        End Try
    End Function
End Class
