''' <summary>
''' One material of the complete inventory: its sku, sellable quantity and packing levels as text.
''' </summary>
Public Class cl_Inventario
    Public Property sku As String
    Public Property qty As String
    Public Property packing_type As String
End Class

''' <summary>
''' Answer of InventarioCompleto: the list of materials and a message.
''' </summary>
Public Class Inventario
    Public Property Inventario As cl_Inventario()
    Public Property Mensaje As String
End Class

''' <summary>
''' One I_STOCKS row of a single material's lookup.
''' </summary>
Public Class Inventario_X_Material
    Public Property MATNR As String
    Public Property LABST As Integer
    Public Property LRMEI As String
    Public Property UMREZ As String
    Public Property UMREN As String
    Public Property LAENG As Decimal
    Public Property BREIT As Decimal
    Public Property HOEHE As Decimal
    Public Property NTGEW As Decimal
    Public Property LABST2 As Integer
End Class

''' <summary>
''' Answer of InventarioPorMaterial: the material's rows and a message.
''' </summary>
Public Class Inv_X_Mat
    Public Property InvXMat As Inventario_X_Material()
    Public Property Mensaje As String
End Class
