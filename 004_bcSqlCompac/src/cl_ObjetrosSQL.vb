' Builds an in-memory DataTable of per-part inventory rows, with nine typed columns plus LABST2,
' and returns it either empty or filled with fixed sample rows. Both public functions first call
' CreaTabla, which adds the columns to the class-level dtInventario, and then return that same
' table object. Every call on one instance therefore works on and hands back a single shared
' table. Failures in any method are caught and written through Cl_EscribeLog instead of being
' thrown to the caller.
Imports System.Data

Public Class cl_ObjetrosSQL

    ''' <summary>
    ''' Created once per instance and never replaced; CreaTabla adds columns to it and both
    ''' functions return it, so a caller holding an earlier result also sees rows added by later
    ''' calls on the same instance.
    ''' </summary>
    Private dtInventario As New DataTable
    Private Columna As DataColumn
    ''' <summary>
    ''' Reused for every new row, so it only ever points at the most recently built row.
    ''' </summary>
    Private renglon As DataRow

    Private oLogs As New Cl_EscribeLog

    ''' <summary>
    ''' Returns the table with its columns and no rows. If an exception is caught, the function ends
    ''' without reaching a Return, so the caller gets Nothing.
    ''' </summary>
    Public Function DevuelveDataTable() As DataTable
        Try
            ' A second call on the same instance makes Columns.Add fail on the first duplicate
            ' column name; CreaTabla logs that, and the table keeps its existing columns and any
            ' rows already added.
            CreaTabla()

            Return dtInventario

        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & " - cl_ObjetrosSQL - DevuelveDataTable")
        End Try

    End Function

    ''' <summary>
    ''' Returns the table filled with ten fixed rows for three part numbers: four for 618348, four
    ''' for 618349 and two for 618352. The table has no primary key, so the two identical
    ''' 618349/MST/103 rows are both kept. On a caught exception the function returns Nothing.
    ''' </summary>
    Public Function DevuelveDataTable_Llena() As DataTable

        Try

            ' Must run before NewRow so the row carries the columns named below; without them,
            ' Item("MATNR") would throw. Calling this function twice on one instance appends
            ' another ten rows to the same table.
            CreaTabla()

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618348"
            renglon.Item("LABST") = 102
            renglon.Item("LRMEI") = "INN"
            renglon.Item("UMREZ") = 2
            renglon.Item("UMREN") = 2
            ' These Double literals are converted to Decimal by the column type when stored. Each
            ' unit repeats one pattern across the rows: INN uses factors 2/2 and measures 22.1 to
            ' 22.4, PZA uses 1/1 and 11.1 to 11.4, MST uses 3/3 and 33.x, and TRM uses 3/3 and
            ' 44.x. UMREZ equals UMREN in every row.
            renglon.Item("LAENG") = 22.1
            renglon.Item("BREIT") = 22.2
            renglon.Item("HOEHE") = 22.3
            renglon.Item("NTGEW") = 22.4
            ' NewRow only creates a detached row with the table's schema; the row becomes part of
            ' the table only when it is added here.
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618348"
            renglon.Item("LABST") = 301
            renglon.Item("LRMEI") = "PZA"
            renglon.Item("UMREZ") = 1
            renglon.Item("UMREN") = 1
            renglon.Item("LAENG") = 11.1
            renglon.Item("BREIT") = 11.2
            renglon.Item("HOEHE") = 11.3
            renglon.Item("NTGEW") = 11.4
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618348"
            renglon.Item("LABST") = 104
            renglon.Item("LRMEI") = "TRM"
            renglon.Item("UMREZ") = 3
            renglon.Item("UMREN") = 3
            renglon.Item("LAENG") = 44.1
            renglon.Item("BREIT") = 44.2
            renglon.Item("HOEHE") = 44.3
            renglon.Item("NTGEW") = 44.4
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618349"
            renglon.Item("LABST") = 101
            renglon.Item("LRMEI") = "PZA"
            renglon.Item("UMREZ") = 1
            renglon.Item("UMREN") = 1
            renglon.Item("LAENG") = 11.1
            renglon.Item("BREIT") = 11.2
            renglon.Item("HOEHE") = 11.3
            renglon.Item("NTGEW") = 11.4
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618349"
            renglon.Item("LABST") = 103
            renglon.Item("LRMEI") = "MST"
            renglon.Item("UMREZ") = 3
            renglon.Item("UMREN") = 3
            renglon.Item("LAENG") = 33.1
            renglon.Item("BREIT") = 33.2
            renglon.Item("HOEHE") = 33.3
            renglon.Item("NTGEW") = 33.4
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618352"
            renglon.Item("LABST") = 2000
            renglon.Item("LRMEI") = "PZA"
            renglon.Item("UMREZ") = 1
            renglon.Item("UMREN") = 1
            renglon.Item("LAENG") = 11.1
            renglon.Item("BREIT") = 11.2
            renglon.Item("HOEHE") = 11.3
            renglon.Item("NTGEW") = 11.4
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618352"
            renglon.Item("LABST") = 102
            renglon.Item("LRMEI") = "INN"
            renglon.Item("UMREZ") = 2
            renglon.Item("UMREN") = 2
            renglon.Item("LAENG") = 22.1
            renglon.Item("BREIT") = 22.2
            renglon.Item("HOEHE") = 22.3
            renglon.Item("NTGEW") = 22.4
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618349"
            renglon.Item("LABST") = 103
            renglon.Item("LRMEI") = "MST"
            renglon.Item("UMREZ") = 3
            renglon.Item("UMREN") = 3
            renglon.Item("LAENG") = 33.1
            renglon.Item("BREIT") = 33.2
            renglon.Item("HOEHE") = 33.3
            renglon.Item("NTGEW") = 33.4
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618349"
            renglon.Item("LABST") = 104
            renglon.Item("LRMEI") = "TRM"
            renglon.Item("UMREZ") = 3
            renglon.Item("UMREN") = 3
            renglon.Item("LAENG") = 44.1
            renglon.Item("BREIT") = 44.2
            renglon.Item("HOEHE") = 44.3
            renglon.Item("NTGEW") = 44.4
            dtInventario.Rows.Add(renglon)

            renglon = dtInventario.NewRow
            renglon.Item("MATNR") = "618348"
            renglon.Item("LABST") = 103
            renglon.Item("LRMEI") = "MST"
            renglon.Item("UMREZ") = 3
            renglon.Item("UMREN") = 3
            renglon.Item("LAENG") = 33.1
            renglon.Item("BREIT") = 33.2
            renglon.Item("HOEHE") = 33.3
            renglon.Item("NTGEW") = 33.4
            dtInventario.Rows.Add(renglon)


            Return dtInventario

        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & " - cl_ObjetrosSQL - DevuelveDataTable")
        End Try

    End Function

    ''' <summary>
    ''' Adds ten columns in a fixed order, which is the column order callers see. The fill code
    ''' above depends on these exact names, so renaming one here breaks every Item assignment that
    ''' uses it.
    ''' </summary>
    Private Sub CreaTabla()
        Try
            'Este procedimiento construye una tabla temporal

            'COLUMNAS 
            'MATNR texto   --> Numero de pieza
            'LABST    int   -->Inventario
            'LRMEI  texto  --->Unidad de medida
            'UMREZ    int   --->Factor del numerador
            'UMREN  int    --->El factor del denomiandor
            'LAENG    decimal ---->longitud
            'BREIT   decimal ----> Anchura
            'HOEHE   decimal ----> altura
            'NTGEW   decimal -----> Peso


            Columna = New DataColumn         'Creamos la primera columna
            Columna.DataType = Type.GetType("System.String") 'Definimos el tipo de datos que almacena la columna
            Columna.ColumnName = "MATNR" 'Establecemos el nombre de la columna.
            dtInventario.Columns.Add(Columna) 'Añadimos la columna a nuestra DataTable.


            Columna = New DataColumn
            Columna.DataType = Type.GetType("System.Int32")
            Columna.ColumnName = "LABST"
            dtInventario.Columns.Add(Columna)

            Columna = New DataColumn
            Columna.DataType = Type.GetType("System.String")
            Columna.ColumnName = "LRMEI"
            dtInventario.Columns.Add(Columna)

            Columna = New DataColumn
            Columna.DataType = Type.GetType("System.Int32")
            Columna.ColumnName = "UMREZ"
            dtInventario.Columns.Add(Columna)

            Columna = New DataColumn
            Columna.DataType = Type.GetType("System.Int32")
            Columna.ColumnName = "UMREN"
            dtInventario.Columns.Add(Columna)

            Columna = New DataColumn
            ' The four measures use Decimal, so the Double values assigned to them are stored as
            ' Decimal, while LABST, UMREZ and UMREN hold whole numbers as Int32.
            Columna.DataType = Type.GetType("System.Decimal")
            Columna.ColumnName = "LAENG"
            dtInventario.Columns.Add(Columna)

            Columna = New DataColumn
            Columna.DataType = Type.GetType("System.Decimal")
            Columna.ColumnName = "BREIT"
            dtInventario.Columns.Add(Columna)

            Columna = New DataColumn
            Columna.DataType = Type.GetType("System.Decimal")
            Columna.ColumnName = "HOEHE"
            dtInventario.Columns.Add(Columna)

            Columna = New DataColumn
            Columna.DataType = Type.GetType("System.Decimal")
            Columna.ColumnName = "NTGEW"
            dtInventario.Columns.Add(Columna)


            ' LABST2 is not in the column list above, and no row built in this class sets it, so
            ' it stays DBNull in every row.
            Columna = New DataColumn
            Columna.DataType = Type.GetType("System.Int32")
            Columna.ColumnName = "LABST2"
            dtInventario.Columns.Add(Columna)

        Catch ex As Exception
            ' Logs through a new Cl_EscribeLog rather than the oLogs field. The error is not
            ' passed on, so the public functions still return the table with whatever columns were
            ' added before the failure.
            Dim Log As New Cl_EscribeLog
            Log.Escribirlog(ex.Message & " : cl_ObjetrosSQL : CreaTabla")
        End Try
    End Sub

End Class
