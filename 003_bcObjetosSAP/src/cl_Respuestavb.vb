Public Class cl_Respuestavb
End Class
