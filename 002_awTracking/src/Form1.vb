' Lets the user view and edit the rows of tbl_parametrosSAP in a grid, and view or empty the
' Errores.log file beside the executable. CargaDataGrids fills a shared DataTable through an
' adapter whose command builder supplies the write commands. Button1 then saves grid edits through
' that same adapter and reloads. Each handler sends failures to the log it displays.
Imports bc_Tracking
Imports System.Data.SqlServerCe
Imports System.IO

Public Class Form1
    Public bdsParamSAP As New BindingSource
    Public daParamSAP As New SqlCeDataAdapter
    Public dsParamSAP As New DataSet
    Public cmbParamSAP As New SqlCeCommandBuilder
    Public dtParamSAP As New DataTable

    Dim oConsultas As New cl_Consultas
    Dim oLogs As New Cl_EscribeLog

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargaDataGrids()

        ' The log is made by the first error, so until then there is nothing to show.
        If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "Errores.log") Then RichTextBox1.LoadFile(AppDomain.CurrentDomain.BaseDirectory & "Errores.log", RichTextBoxStreamType.PlainText)
    End Sub
    Public Sub CargaDataGrids()
        Dim cnSqlCE As New SqlCeConnection
        cnSqlCE = oConsultas.ConectaBD

        Try
            cnSqlCE.Open()

            ' Cleared so a reload replaces the rows already in the table instead of adding to
            ' them.
            dtParamSAP.Clear()
            ' Given a connection string rather than cnSqlCE, so the adapter opens and closes its
            ' own connection for Fill.
            daParamSAP = New SqlCeDataAdapter("SELECT * FROM tbl_parametrosSAP", oConsultas.ConectaBD.ConnectionString)
            ' Binds to the new adapter so that Update in Button1_Click has generated insert,
            ' update and delete commands.
            cmbParamSAP = New SqlCeCommandBuilder(daParamSAP)

            daParamSAP.Fill(dtParamSAP)
            bdsParamSAP.DataSource = dtParamSAP
            ' Bound once the source has its columns: Mono's grid makes no columns for a source
            ' that gets them later.
            dgvSAP.DataSource = bdsParamSAP
            dgvSAP.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

            cnSqlCE.Close()
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "Form1CargaDataGrids")
        Finally
            cnSqlCE.Close()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try

            ' Ends the grid's pending row edit, which Mono's grid does not do when it loses focus.
            bdsParamSAP.EndEdit()
            ' Sends only rows changed since the last Fill, and the reload then shows the stored
            ' state.
            daParamSAP.Update(CType(bdsParamSAP.DataSource, DataTable))
            CargaDataGrids()
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "Form1Button1_Click")
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' Opening the writer without append empties the file; nothing is written.
            Using fs As New StreamWriter(AppDomain.CurrentDomain.BaseDirectory & "Errores.log")
                fs.Flush()
            End Using

            RichTextBox1.Refresh()
            RichTextBox1.LoadFile(AppDomain.CurrentDomain.BaseDirectory & "Errores.log", RichTextBoxStreamType.PlainText)
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & " - Form1 - Button2_Click")
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            ' A missing log raises an exception, which is caught below.
            RichTextBox1.LoadFile(AppDomain.CurrentDomain.BaseDirectory & "Errores.log", RichTextBoxStreamType.PlainText)
        Catch ex As Exception
            oLogs.Escribirlog(ex.Message & "Form1Button3_Click")
        End Try
    End Sub
End Class
