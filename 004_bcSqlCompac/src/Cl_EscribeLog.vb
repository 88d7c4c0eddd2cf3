Imports System.IO
''' <summary>
''' Appends lines to Errores.log in the application's base directory, creating the file on first
''' use.
''' </summary>
Public Class Cl_EscribeLog

    ''' <summary>
    ''' Prefixes the line with the local time as "dd-MM-yyyy HH:mm:ss -&gt; ", day first and 24-hour
    ''' clock.
    ''' </summary>
    Sub Escribirlog(ByVal strLinea As String)
        Try
            strLinea = Now.ToString("dd-MM-yyyy HH:mm:ss") & " -> " & strLinea
            If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "Errores.log") = True Then
                Dim objWriter As StreamWriter
                objWriter = File.AppendText(AppDomain.CurrentDomain.BaseDirectory & "Errores.log")
                objWriter.WriteLine(strLinea)
                objWriter.Flush()
                objWriter.Close()
            Else
                ' File.Create returns an open stream, so it is disposed here to release the file
                ' before AppendText opens it again.
                File.Create(AppDomain.CurrentDomain.BaseDirectory & "Errores.log").Dispose()
                Dim objWriter As StreamWriter
                objWriter = File.AppendText(AppDomain.CurrentDomain.BaseDirectory & "Errores.log")
                objWriter.WriteLine(strLinea)
                objWriter.Flush()
                objWriter.Close()
            End If
        Catch ex As Exception
            ' The log itself cannot be written, so the error goes to the trace listeners rather
            ' than back into this method, which would fail again without end.
            Trace.WriteLine(ex.Message & " : ObtenCadena : ObtenCadena")
        End Try

    End Sub

    ''' <summary>
    ''' Writes the line exactly as given, with no timestamp, to the same Errores.log.
    ''' </summary>
    Sub Mensaje(ByVal strLinea As String)
        Try
            ' Verifica si existe el archivo de Log
            If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "Errores.log") = True Then
                Dim objWriter As StreamWriter
                ' Agrega el evento al archivo y le coloca salto de linea
                objWriter = File.AppendText(AppDomain.CurrentDomain.BaseDirectory & "Errores.log")
                objWriter.WriteLine(strLinea)
                ' Guarda y cierra la asignacion de objWriter 
                objWriter.Flush()
                objWriter.Close()
            Else
                ' crea el archivo de Log y a continuacion agrega el primer registro con salto de linea
                File.Create(AppDomain.CurrentDomain.BaseDirectory & "Errores.log").Dispose()
                Dim objWriter As StreamWriter
                objWriter = File.AppendText(AppDomain.CurrentDomain.BaseDirectory & "Errores.log")
                objWriter.WriteLine(strLinea)
                objWriter.Flush()
                objWriter.Close()
            End If
        Catch ex As Exception
            Dim oLogs As New Cl_EscribeLog
            oLogs.Escribirlog(ex.Message & " : ObtenCadena : ObtenCadena")
        End Try
    End Sub
End Class
