Imports System.Data.SqlServerCe

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What each test lays out for itself: the database made from the shipped schema, SAP's data and
''' paths built the way the code builds them.
''' </summary>
Module Datos
    Public ReadOnly Base As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly ArchivoLog As String = Base & "Errores.log"
    Public Const ColumnasStock As String = "MATNR,LABST,MEINH,UMREZ,UMREN,LAENG,BREIT,HOEHE,NTGEW,LABST2"

    Sub NuevaBase()
        Dim archivo As String = Base & "bd_OrdenInventario.sdf"
        File.Delete(archivo)
        Ejecuta(File.ReadAllText(Path.Combine(Base, "bd_OrdenInventario.sql")))
    End Sub

    Sub Ejecuta(sql As String, ParamArray valores() As Object)
        Using cn As SqlCeConnection = New bc_SqlCompac.cl_Consultas().ConectaBD()
            cn.Open()
            Using cmd As New SqlCeCommand(sql, cn)
                For i = 0 To valores.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, valores(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Writes the rows of one table parameter of an RFC function for the SAP stand-in.</summary>
    Sub DatosSAP(funcion As String, tabla As String, columnas As String, ParamArray filas()() As Object)
        Dim ds As New DataSet
        Dim dt As DataTable = ds.Tables.Add(tabla)
        For Each columna In columnas.Split(","c)
            dt.Columns.Add(columna)
        Next
        For Each fila In filas
            dt.Rows.Add(fila)
        Next
        Directory.CreateDirectory(Path.Combine(Base, "SAP"))
        ds.WriteXml(Path.Combine(Base, "SAP", funcion & ".xml"))
    End Sub
End Module
