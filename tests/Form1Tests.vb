Imports System.Windows.Forms
Imports bc_SqlCompac

''' <summary>Form1 as the program shows it; needs a display (Xvfb in CI).</summary>
Public Class Form1Tests
    ''' <summary>
    ''' Each test gets a fresh database from the schema.
    ''' </summary>
    Public Sub New()
        NuevaBase()
        ' No error logged yet, so there is no Errores.log when the window opens.
        File.Delete(ArchivoLog)
    End Sub

    ''' <summary>
    ''' Find with True also searches nested containers such as tab pages; indexing (0) throws when
    ''' no control has that name.
    ''' </summary>
    Shared Function Control(Of T As Control)(form As Form, nombre As String) As T
        Return CType(form.Controls.Find(nombre, True)(0), T)
    End Function

    <Fact>
    Public Sub ParametrosSAP_SeEditanYSeGuardan()
        Using form As New awTracking.Form1
            form.Show()
            Dim dgvSAP = Control(Of DataGridView)(form, "dgvSAP")
            ' The grid is filled from tbl_parametrosSAP when the form is shown; the fresh schema's
            ' ASHOST is localhost.
            Assert.Equal("localhost", dgvSAP.Rows(0).Cells("ASHOST").Value)

            dgvSAP.Rows(0).Cells("ASHOST").Value = "sap.example"
            ' Button1 saves the grid to the database; afterwards the grid still has one row with
            ' the new value, so saving doesn't duplicate it.
            Control(Of Button)(form, "Button1").PerformClick()

            Assert.Equal("sap.example", New cl_Consultas().ObtenParametrosEdix()(0).Item("ASHOST"))
            Assert.Equal(1, dgvSAP.Rows.Count)
            Assert.Equal("sap.example", dgvSAP.Rows(0).Cells("ASHOST").Value)
        End Using
    End Sub

    <Fact>
    Public Sub Errores_SeMuestranSeRefrescanYSeBorran()
        Dim oLog As New Cl_EscribeLog
        oLog.Mensaje("anterior")
        Using form As New awTracking.Form1
            form.Show()
            ' The errors tab shows the log file's text as it was when the form opened.
            Control(Of TabControl)(form, "TabControl1").SelectedIndex = 1
            Dim texto = Control(Of RichTextBox)(form, "RichTextBox1")
            Assert.Equal("anterior", texto.Text.Trim())

            oLog.Mensaje("nueva")
            ' Button3 rereads the file, and Button2 empties both the box and the file, which stays
            ' with length 0.
            Control(Of Button)(form, "Button3").PerformClick()
            Assert.Equal("anterior" & vbLf & "nueva", texto.Text.Trim().Replace(vbCr, ""))

            Control(Of Button)(form, "Button2").PerformClick()
            Assert.Equal("", texto.Text)
            Assert.Equal(0, New FileInfo(ArchivoLog).Length)
        End Using
    End Sub
End Class
