''' <summary>
''' DataSet tipado del formulario: empieza vacío y recibe por Merge las tablas que DBF lee de cada
''' .DBF (Marcas, Rubros, Productos, ProductosStock, Localidades, Clientes, Proveedores, Transportes).
''' </summary>
<Serializable()>
Partial Public Class DSMigrador
    Inherits DataSet

    Public Sub New()
        MyBase.New()
        Me.DataSetName = "DSMigrador"
    End Sub

End Class
