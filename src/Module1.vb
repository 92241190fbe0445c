''' <summary>
''' Arma el SQL de alta (_I), modificación por clave (_U) y baja por clave (_D) de cada tabla de SIGA
''' que usa la migración. Cada valor va como parámetro (@Columna): el SQL armado queda con sus valores
''' en Parametros, y Execute los carga en el comando que crea y deja la lista vacía.
''' </summary>
Module Module1

    ''' <summary>
    ''' Module-level list holding the name and value pairs for the SQL string most recently returned
    ''' by any builder below. Every builder clears it through Cargar, so a caller must run or copy
    ''' the pending parameters before asking for the next statement. Building two statements and
    ''' then executing the first would bind the second one's values. Names carry the "@" prefix, so
    ''' they match the placeholders in the statement text exactly.
    ''' </summary>
    Friend Parametros As New List(Of KeyValuePair(Of String, Object))

    ''' <summary>
    ''' These lists are shared by an insert and an update builder for the same table, and their
    ''' order is the contract. Cargar pairs the N-th name with the N-th argument, so reordering,
    ''' adding or removing a name here means changing the argument order in every call that uses the
    ''' constant. Names must contain no spaces: Split does not trim them, so a space would end up
    ''' inside both the column name and the parameter name.
    ''' </summary>
    Private Const ColumnasProductos As String = "IdProducto,Descripcion,IdUnidadMedida,CodigoAlternativo,IdMarca,IdModelo,IdRubro,IdSubRubro,IdTipoProducto,TipoImpuesto,PorcentajeIva,ImpuestoInterno,Activo,Vendible,Compuesto,Fraccionable,Observaciones,Importado,Pesable,DescripcionAmpliada,Seriado,ConVencimiento,Comprable,ControlaStock,IdMoneda,Discontinuado,EnOferta,Destacado,Ubicacion,Medida,Color,Talle,Peso,PrecioPorLista,CantidadMinima,CantidadMaxima,PuntoPedido,Imagen,Garantia,ImprimeEtiqueta,Insumo,Servicio,Kit,UnidadCompra,VentaWeb,FactorConversion,IdProveedor,CodigoProveedor,PartidaArancelaria,Consignacion,DescuentoCosto1,DescuentoCosto2,DescuentoCosto3,DescuentoPrecio1,DescuentoPrecio2,DescuentoPrecio3,PrecioLibre,FechaAlta,FechaBaja,Alto,Ancho,Largo,Volumen,DiasReposicion,IvaIncluido"
    Private Const ColumnasClientes As String = "IdCliente,CodigoCliente,Nombre,NombreFantasia,Direccion,CodPostal,Telefono,FechaAlta,IdZona,Email,Celular,Fax,Contacto,Observaciones,DireccionEntrega,IdLocalidad,FechaUltimaCompra,FechaModificacion,LimiteCredito,DiasCredito,IdListaPrecio,TipoIVA,Cuit,TipoDocEmpleado,NroDocEmpleado,IngresosBrutos,Descuento,Categoria,Recargo,IdTransportista,IdFormaPago,IdCondicionVenta,Activo,Web,DiasVisita,IdRepartidor,HorarioEntrega,Bloqueado,ExentoIIBB,AgenteRetencion,PorcentajeIIBB,PorcentajePercepcion,SaldoInicial,SaldoActual,CantidadCuotas,IdSucursal,Barrio,Referencia,TipoDocumento,NumeroDocumento"
    ''' <summary>
    ''' Starts at NombreFantasia and holds no key column. Proveedores_I prefixes
    ''' "IdProveedor,CodigoProveedor," and Proveedores_U prefixes only "IdProveedor,", then both
    ''' append this list, so the part the two statements share is written once.
    ''' </summary>
    Private Const ColumnasProveedores As String = "NombreFantasia,IdTipoProveedor,RazonSocial,Direccion,IdLocalidad,Cuit,Telefono,Celular,IdCondicionIva,Contacto,Email,Fax,IdCategoria,IdRubro,IdFormaPago,Activo,Exento,DiasPago,Observaciones,LimiteCredito,IdCondicionGanancias,AgenteRetencion"
    Private Const ColumnasTransportistas As String = "IdTransportista,Nombre,Direccion,IdLocalidad,Cuit,Telefono,IdCondicionIva,Email"
    ''' <summary>
    ''' Used only by the insert. The matching delete passes just IdProveedor and IdProducto as its
    ''' key.
    ''' </summary>
    Private Const ColumnasProductosProveedores As String = "IdProveedor,IdProducto,CodigoProductoProveedor,IdMoneda,FechaUltimaCompra,CostoLista,Descuento1,Descuento2,Descuento3,Descuento4,Descuento5,PlazoEntrega"
    ''' <summary>
    ''' The leading columns double as the update key. ProductosSucursales_U takes the first two of
    ''' this list (IdProducto, IdSucursal), and ProductosSucursalesPrecios_U takes the first three
    ''' of the next one, so key columns must stay at the front of both strings.
    ''' </summary>
    Private Const ColumnasProductosSucursales As String = "IdProducto,IdSucursal,CostoLista,CostoReposicion,StockMinimo,StockActual,StockOptimo,StockMaximo,Usuario,FechaModificacion"
    Private Const ColumnasProductosSucursalesPrecios As String = "IdProducto,IdSucursal,IdListaPrecio,Precio,FechaModificacion,Usuario"

    ' Deja en Parametros un valor por columna; Nothing va como DBNull.
    Private Function Cargar(ByVal columnas As String, ByVal valores() As Object) As String()
        ' Each split name is used twice: as the SQL column name in the statement text and, with
        ' "@" added, as the parameter name. Each entry must therefore be a bare column identifier.
        Dim nombres() As String = columnas.Split(","c)
        ' Clearing before filling is what makes Parametros describe only the statement being built
        ' now. Without it, pairs from the previous call would be bound as well.
        Parametros.Clear()
        ' Pairing is purely positional over the number of names. If valores has fewer items than
        ' there are names, valores(i) throws IndexOutOfRangeException after Parametros has already
        ' been partly refilled. Values beyond the last name are ignored without any error.
        For i As Integer = 0 To nombres.Length - 1
            ' Values are stored boxed as they were passed, so their .NET type (Integer, Long,
            ' Decimal, Double, Boolean, Date, String) is what the command sees later. Builder
            ' parameters declared as Date or as a numeric type can never be Nothing at this point:
            ' a Date arrives as Date.MinValue, not as NULL. Only String and Object arguments can
            ' end up as DBNull.
            Parametros.Add(New KeyValuePair(Of String, Object)("@" & nombres(i), If(valores(i), DBNull.Value)))
        Next
        ' Returning the names lets Insertar, Actualizar and Borrar build their text from the same
        ' split that named the parameters. The statement text and Parametros therefore always list
        ' the same columns in the same order.
        Return nombres
    End Function

    Private Function Insertar(ByVal tabla As String, ByVal columnas As String, ByVal ParamArray valores() As Object) As String
        Dim nombres() As String = Cargar(columnas, valores)
        ' Example: Marcas_I(5, "Herramientas", 1) yields "INSERT INTO Marcas (IdMarca,
        ' Descripcion, Estado) VALUES (@IdMarca, @Descripcion, @Estado)", with Parametros holding
        ' @IdMarca=5, @Descripcion="Herramientas" and @Estado=1. The second Join uses ", @" as its
        ' separator, and the literal "(@" supplies the prefix of the first name. Table and column
        ' names are concatenated into the text rather than passed as parameters.
        Return "INSERT INTO " & tabla & " (" & String.Join(", ", nombres) & ") VALUES (@" & String.Join(", @", nombres) & ")"
    End Function

    Private Function Condicion(ByVal nombres As IEnumerable(Of String)) As String
        ' Builds "A = @A AND B = @B" from the names given, in their order, and serves as the WHERE
        ' clause of updates and deletes. With no names it returns an empty string.
        Return String.Join(" AND ", nombres.Select(Function(n) n & " = @" & n))
    End Function

    ' Las primeras "claves" columnas forman el WHERE; las demás, el SET.
    Private Function Actualizar(ByVal tabla As String, ByVal claves As Integer, ByVal columnas As String, ByVal ParamArray valores() As Object) As String
        Dim nombres() As String = Cargar(columnas, valores)
        ' Cargar still creates a parameter for each key column, and these appear only in the
        ' WHERE, so every placeholder is used exactly once. Example: Marcas_U(5, "Herramientas",
        ' 0) with claves = 1 gives "UPDATE Marcas SET Descripcion = @Descripcion, Estado = @Estado
        ' WHERE IdMarca = @IdMarca". claves must be at least 1 so the WHERE has a condition. It
        ' must also be below the column count so the SET list is not empty.
        Return "UPDATE " & tabla & " SET " & String.Join(", ", nombres.Skip(claves).Select(Function(n) n & " = @" & n)) & " WHERE " & Condicion(nombres.Take(claves))
    End Function

    Private Function Borrar(ByVal tabla As String, ByVal columnas As String, ByVal ParamArray valores() As Object) As String
        ' Every column passed becomes part of the condition and no SET is built, so delete
        ' builders pass only the identifying columns.
        Return "DELETE FROM " & tabla & " WHERE " & Condicion(Cargar(columnas, valores))
    End Function

    Public Function Marcas_I(ByVal IdMarca As Integer, ByVal Descripcion As String, ByVal Estado As Integer) As String
        ' The caller's IdMarca is written as given, together with the other two columns.
        Return Insertar("Marcas", "IdMarca,Descripcion,Estado", IdMarca, Descripcion, Estado)
    End Function

    Public Function Marcas_U(ByVal IdMarca As Integer, ByVal Descripcion As String, ByVal Estado As Integer) As String
        ' Uses the same column string as the insert, with claves = 1. The row with this IdMarca
        ' gets Descripcion and Estado overwritten.
        Return Actualizar("Marcas", 1, "IdMarca,Descripcion,Estado", IdMarca, Descripcion, Estado)
    End Function

    Public Function Rubros_I(ByVal IdRubro As Integer, ByVal Descripcion As String) As String
        ' Both columns are written, IdRubro taken from the caller.
        Return Insertar("Rubros", "IdRubro,Descripcion", IdRubro, Descripcion)
    End Function

    Public Function Rubros_U(ByVal IdRubro As Integer, ByVal Descripcion As String) As String
        ' Keyed on IdRubro. Only Descripcion is rewritten.
        Return Actualizar("Rubros", 1, "IdRubro,Descripcion", IdRubro, Descripcion)
    End Function

    Public Function SubRubros_I(ByVal IdSubRubro As Integer, ByVal IdRubro As Integer, ByVal Descripcion As String) As String
        ' IdRubro is stored alongside the subrubro's own identifier.
        Return Insertar("SubRubros", "IdSubRubro,IdRubro,Descripcion", IdSubRubro, IdRubro, Descripcion)
    End Function

    Public Function SubRubros_U(ByVal IdSubRubro As Integer, ByVal IdRubro As Integer, ByVal Descripcion As String) As String
        ' Only IdSubRubro is the key. IdRubro sits in the SET and is overwritten like Descripcion.
        Return Actualizar("SubRubros", 1, "IdSubRubro,IdRubro,Descripcion", IdSubRubro, IdRubro, Descripcion)
    End Function

    Public Function Productos_I(ByVal IdProducto As String, ByVal Descripcion As String, ByVal IdUnidadMedida As Integer, ByVal CodigoAlternativo As String,
                                ByVal IdMarca As Integer, ByVal IdModelo As Integer, ByVal IdRubro As Integer, ByVal IdSubRubro As Integer, ByVal IdTipoProducto As Integer,
                                ByVal TipoImpuesto As String, ByVal PorcentajeIva As Decimal, ByVal ImpuestoInterno As Decimal, ByVal Activo As Boolean, ByVal Vendible As Boolean,
                                ByVal Compuesto As Boolean, ByVal Fraccionable As Boolean, ByVal Observaciones As String, ByVal Importado As Boolean, ByVal Pesable As Boolean,
                                ByVal DescripcionAmpliada As String, ByVal Seriado As Boolean, ByVal ConVencimiento As Boolean, ByVal Comprable As Boolean, ByVal ControlaStock As Boolean,
                                ByVal IdMoneda As Integer, ByVal Discontinuado As Boolean, ByVal EnOferta As Boolean, ByVal Destacado As Boolean, ByVal Ubicacion As String,
                                ByVal Medida As String, ByVal Color As String, ByVal Talle As String, ByVal Peso As Decimal, ByVal PrecioPorLista As Boolean,
                                ByVal CantidadMinima As Integer, ByVal CantidadMaxima As Integer, ByVal PuntoPedido As Integer, ByVal Imagen As String, ByVal Garantia As String,
                                ByVal ImprimeEtiqueta As Boolean, ByVal Insumo As Boolean, ByVal Servicio As Boolean, ByVal Kit As Boolean, ByVal UnidadCompra As String,
                                ByVal VentaWeb As Boolean, ByVal FactorConversion As Decimal, ByVal IdProveedor As Long, ByVal CodigoProveedor As String, ByVal PartidaArancelaria As String,
                                ByVal Consignacion As Boolean, ByVal DescuentoCosto1 As Decimal, ByVal DescuentoCosto2 As Decimal, ByVal DescuentoCosto3 As Decimal,
                                ByVal DescuentoPrecio1 As Decimal, ByVal DescuentoPrecio2 As Decimal, ByVal DescuentoPrecio3 As Decimal, ByVal PrecioLibre As Boolean,
                                ByVal FechaAlta As Object, ByVal FechaBaja As Object, ByVal Alto As Decimal, ByVal Ancho As Decimal, ByVal Largo As Decimal, ByVal Volumen As Decimal,
                                ByVal DiasReposicion As Integer, ByVal IvaIncluido As String) As String
        ' Arguments follow ColumnasProductos one for one, and IdProducto is a String here.
        ' FechaAlta and FechaBaja are Object, so passing Nothing stores NULL. The Date-typed
        ' parameters of the other builders cannot do that.
        Return Insertar("Productos", ColumnasProductos, IdProducto, Descripcion, IdUnidadMedida, CodigoAlternativo, IdMarca, IdModelo, IdRubro, IdSubRubro, IdTipoProducto,
                        TipoImpuesto, PorcentajeIva, ImpuestoInterno, Activo, Vendible, Compuesto, Fraccionable, Observaciones, Importado, Pesable, DescripcionAmpliada,
                        Seriado, ConVencimiento, Comprable, ControlaStock, IdMoneda, Discontinuado, EnOferta, Destacado, Ubicacion, Medida, Color, Talle, Peso,
                        PrecioPorLista, CantidadMinima, CantidadMaxima, PuntoPedido, Imagen, Garantia, ImprimeEtiqueta, Insumo, Servicio, Kit, UnidadCompra, VentaWeb,
                        FactorConversion, IdProveedor, CodigoProveedor, PartidaArancelaria, Consignacion, DescuentoCosto1, DescuentoCosto2, DescuentoCosto3,
                        DescuentoPrecio1, DescuentoPrecio2, DescuentoPrecio3, PrecioLibre, FechaAlta, FechaBaja, Alto, Ancho, Largo, Volumen, DiasReposicion, IvaIncluido)
    End Function

    Public Function Productos_U(ByVal IdProducto As String, ByVal Descripcion As String, ByVal IdMarca As Integer, ByVal IdRubro As Integer, ByVal IdSubRubro As Integer,
                                ByVal PorcentajeIva As Decimal, ByVal DescripcionAmpliada As String, ByVal DescuentoCosto1 As Decimal, ByVal DescuentoCosto2 As Decimal,
                                ByVal DescuentoCosto3 As Decimal, ByVal DescuentoPrecio1 As Decimal, ByVal DescuentoPrecio2 As Decimal, ByVal DescuentoPrecio3 As Decimal,
                                ByVal IdProveedor As Long, ByVal IvaIncluido As String) As String
        ' Rewrites only the fifteen listed columns of the product with this IdProducto. Flags,
        ' measures, dates and every other column written by Productos_I keep their stored values.
        Return Actualizar("Productos", 1, "IdProducto,Descripcion,IdMarca,IdRubro,IdSubRubro,PorcentajeIva,DescripcionAmpliada,DescuentoCosto1,DescuentoCosto2,DescuentoCosto3,DescuentoPrecio1,DescuentoPrecio2,DescuentoPrecio3,IdProveedor,IvaIncluido",
                          IdProducto, Descripcion, IdMarca, IdRubro, IdSubRubro, PorcentajeIva, DescripcionAmpliada, DescuentoCosto1, DescuentoCosto2, DescuentoCosto3,
                          DescuentoPrecio1, DescuentoPrecio2, DescuentoPrecio3, IdProveedor, IvaIncluido)
    End Function

    Public Function ProductosProveedores_I(ByVal IdProveedor As Long, ByVal IdProducto As String, ByVal CodigoProductoProveedor As String, ByVal IdMoneda As Integer,
                                           ByVal FechaUltimaCompra As Object, ByVal CostoLista As Decimal, ByVal Descuento1 As Decimal, ByVal Descuento2 As Decimal,
                                           ByVal Descuento3 As Decimal, ByVal Descuento4 As Decimal, ByVal Descuento5 As Decimal, ByVal PlazoEntrega As Integer) As String
        ' FechaUltimaCompra is Object, so Nothing reaches the database as NULL. CostoLista and the
        ' five discounts are Decimal and always carry a value.
        Return Insertar("ProductosProveedores", ColumnasProductosProveedores, IdProveedor, IdProducto, CodigoProductoProveedor, IdMoneda, FechaUltimaCompra, CostoLista,
                        Descuento1, Descuento2, Descuento3, Descuento4, Descuento5, PlazoEntrega)
    End Function

    Public Function ProductosProveedores_D(ByVal IdProveedor As Long, ByVal IdProducto As String) As String
        ' Produces "DELETE FROM ProductosProveedores WHERE IdProveedor = @IdProveedor AND
        ' IdProducto = @IdProducto". Only the rows matching both values are removed.
        Return Borrar("ProductosProveedores", "IdProveedor,IdProducto", IdProveedor, IdProducto)
    End Function

    Public Function ProductosSucursales_I(ByVal IdProducto As String, ByVal IdSucursal As Integer, ByVal CostoLista As Decimal, ByVal CostoReposicion As Decimal,
                                          ByVal StockMinimo As Decimal, ByVal StockActual As Decimal, ByVal StockOptimo As Decimal, ByVal StockMaximo As Decimal,
                                          ByVal Usuario As String, ByVal FechaModificacion As Date) As String
        ' All ten columns of ColumnasProductosSucursales are written. FechaModificacion is a Date,
        ' so it is never NULL.
        Return Insertar("ProductosSucursales", ColumnasProductosSucursales, IdProducto, IdSucursal, CostoLista, CostoReposicion, StockMinimo, StockActual, StockOptimo,
                        StockMaximo, Usuario, FechaModificacion)
    End Function

    Public Function ProductosSucursales_U(ByVal IdProducto As String, ByVal IdSucursal As Integer, ByVal CostoLista As Decimal, ByVal CostoReposicion As Decimal,
                                          ByVal StockMinimo As Decimal, ByVal StockActual As Decimal, ByVal StockOptimo As Decimal, ByVal StockMaximo As Decimal,
                                          ByVal Usuario As String, ByVal FechaModificacion As Date) As String
        ' With claves = 2 the result is "UPDATE ProductosSucursales SET CostoLista = @CostoLista,
        ' ..., FechaModificacion = @FechaModificacion WHERE IdProducto = @IdProducto AND
        ' IdSucursal = @IdSucursal". The costs, the four stock figures, Usuario and
        ' FechaModificacion are all replaced.
        Return Actualizar("ProductosSucursales", 2, ColumnasProductosSucursales, IdProducto, IdSucursal, CostoLista, CostoReposicion, StockMinimo, StockActual, StockOptimo,
                          StockMaximo, Usuario, FechaModificacion)
    End Function

    Public Function ProductosSucursalesPrecios_I(ByVal IdProducto As String, ByVal IdSucursal As Integer, ByVal IdListaPrecio As Integer, ByVal Precio As Decimal,
                                                 ByVal FechaModificacion As Date, ByVal Usuario As String) As String
        ' The argument order puts FechaModificacion before Usuario, matching the constant.
        Return Insertar("ProductosSucursalesPrecios", ColumnasProductosSucursalesPrecios, IdProducto, IdSucursal, IdListaPrecio, Precio, FechaModificacion, Usuario)
    End Function

    Public Function ProductosSucursalesPrecios_U(ByVal IdProducto As String, ByVal IdSucursal As Integer, ByVal IdListaPrecio As Integer, ByVal Precio As Decimal,
                                                 ByVal FechaModificacion As Date, ByVal Usuario As String) As String
        ' With claves = 3, IdProducto, IdSucursal and IdListaPrecio form the WHERE. Only Precio,
        ' FechaModificacion and Usuario go in the SET, so one price per product, branch and price
        ' list is changed.
        Return Actualizar("ProductosSucursalesPrecios", 3, ColumnasProductosSucursalesPrecios, IdProducto, IdSucursal, IdListaPrecio, Precio, FechaModificacion, Usuario)
    End Function

    Public Function Localidades_I(ByVal IdLocalidad As Integer, ByVal IdProvincia As String, ByVal Descripcion As String) As String
        ' IdProvincia is a String while IdLocalidad is an Integer, and each boxed value keeps that
        ' type as a parameter.
        Return Insertar("Localidades", "IdLocalidad,IdProvincia,Descripcion", IdLocalidad, IdProvincia, Descripcion)
    End Function

    Public Function CategoriasProveedores_I(ByVal IdCategoria As Integer, ByVal Descripcion As String) As String
        ' Insert only. There is no update or delete builder for this table.
        Return Insertar("CategoriasProveedores", "IdCategoria,Descripcion", IdCategoria, Descripcion)
    End Function

    Public Function RubrosCompras_I(ByVal IdRubro As Integer, ByVal Descripcion As String) As String
        ' Insert only, with the same two-column shape as Rubros_I but a different table.
        Return Insertar("RubrosCompras", "IdRubro,Descripcion", IdRubro, Descripcion)
    End Function

    Public Function Proveedores_I(ByVal IdProveedor As Long, ByVal CodigoProveedor As Long, ByVal NombreFantasia As String, ByVal IdTipoProveedor As Integer,
                                  ByVal RazonSocial As String, ByVal Direccion As String, ByVal IdLocalidad As Integer, ByVal Cuit As String, ByVal Telefono As String,
                                  ByVal Celular As String, ByVal IdCondicionIva As Integer, ByVal Contacto As String, ByVal Email As String, ByVal Fax As String,
                                  ByVal IdCategoria As Integer, ByVal IdRubro As Integer, ByVal IdFormaPago As Integer, ByVal Activo As Boolean, ByVal Exento As Boolean,
                                  ByVal DiasPago As Integer, ByVal Observaciones As String, ByVal LimiteCredito As Decimal, ByVal IdCondicionGanancias As Integer,
                                  ByVal AgenteRetencion As Boolean, ByVal FechaAlta As Date, ByVal FechaModificacion As Date, ByVal FechaUltimaCompra As Date,
                                  ByVal Bloqueado As Boolean, ByVal SaldoInicial As Decimal, ByVal RetieneIIBB As Boolean, ByVal PorcentajeIIBB As Decimal, ByVal NroIIBB As Long,
                                  ByVal FechaBaja As Object, ByVal IdProveedorNativo As String) As String
        ' The column string is IdProveedor, CodigoProveedor, the 22 shared names, then ten
        ' trailing names ending in IdProveedorNativo. The argument list must follow exactly that
        ' order. FechaBaja is Object, so it is the only date that can be stored as NULL.
        Return Insertar("Proveedores", "IdProveedor,CodigoProveedor," & ColumnasProveedores & ",FechaAlta,FechaModificacion,FechaUltimaCompra,Bloqueado,SaldoInicial,RetieneIIBB,PorcentajeIIBB,NroIIBB,FechaBaja,IdProveedorNativo",
                        IdProveedor, CodigoProveedor, NombreFantasia, IdTipoProveedor, RazonSocial, Direccion, IdLocalidad, Cuit, Telefono, Celular, IdCondicionIva,
                        Contacto, Email, Fax, IdCategoria, IdRubro, IdFormaPago, Activo, Exento, DiasPago, Observaciones, LimiteCredito, IdCondicionGanancias,
                        AgenteRetencion, FechaAlta, FechaModificacion, FechaUltimaCompra, Bloqueado, SaldoInicial, RetieneIIBB, PorcentajeIIBB, NroIIBB, FechaBaja,
                        IdProveedorNativo)
    End Function

    Public Function Proveedores_U(ByVal IdProveedor As Long, ByVal NombreFantasia As String, ByVal IdTipoProveedor As Integer, ByVal RazonSocial As String,
                                  ByVal Direccion As String, ByVal IdLocalidad As Integer, ByVal Cuit As String, ByVal Telefono As String, ByVal Celular As String,
                                  ByVal IdCondicionIva As Integer, ByVal Contacto As String, ByVal Email As String, ByVal Fax As String, ByVal IdCategoria As Integer,
                                  ByVal IdRubro As Integer, ByVal IdFormaPago As Integer, ByVal Activo As Boolean, ByVal Exento As Boolean, ByVal DiasPago As Integer,
                                  ByVal Observaciones As String, ByVal LimiteCredito As Decimal, ByVal IdCondicionGanancias As Integer, ByVal AgenteRetencion As Boolean) As String
        ' Keyed on IdProveedor, with the SET covering the 22 shared columns. CodigoProveedor and
        ' the ten trailing insert-only columns (dates, Bloqueado, SaldoInicial, the IIBB fields,
        ' IdProveedorNativo) are left as they were.
        Return Actualizar("Proveedores", 1, "IdProveedor," & ColumnasProveedores, IdProveedor, NombreFantasia, IdTipoProveedor, RazonSocial, Direccion, IdLocalidad,
                          Cuit, Telefono, Celular, IdCondicionIva, Contacto, Email, Fax, IdCategoria, IdRubro, IdFormaPago, Activo, Exento, DiasPago, Observaciones,
                          LimiteCredito, IdCondicionGanancias, AgenteRetencion)
    End Function

    Public Function Transportistas_I(ByVal IdTransportista As Integer, ByVal Nombre As String, ByVal Direccion As String, ByVal IdLocalidad As Integer,
                                     ByVal Cuit As String, ByVal Telefono As String, ByVal IdCondicionIva As Integer, ByVal Email As String) As String
        ' Writes all eight columns of ColumnasTransportistas, in the constant's order.
        Return Insertar("Transportistas", ColumnasTransportistas, IdTransportista, Nombre, Direccion, IdLocalidad, Cuit, Telefono, IdCondicionIva, Email)
    End Function

    Public Function Transportistas_U(ByVal IdTransportista As Integer, ByVal Nombre As String, ByVal Direccion As String, ByVal IdLocalidad As Integer,
                                     ByVal Cuit As String, ByVal Telefono As String, ByVal IdCondicionIva As Integer, ByVal Email As String) As String
        ' Same constant with claves = 1, so IdTransportista selects the row and the other seven
        ' columns are overwritten.
        Return Actualizar("Transportistas", 1, ColumnasTransportistas, IdTransportista, Nombre, Direccion, IdLocalidad, Cuit, Telefono, IdCondicionIva, Email)
    End Function

    Public Function Categorias_I(ByVal IdCategoria As Integer, ByVal Descripcion As String, ByVal Descuento As Decimal, ByVal Recargo As Decimal,
                                 ByVal Observaciones As String) As String
        ' All five columns are passed explicitly. Descuento and Recargo are Decimal, so they are
        ' never NULL.
        Return Insertar("Categorias", "IdCategoria,Descripcion,Descuento,Recargo,Observaciones", IdCategoria, Descripcion, Descuento, Recargo, Observaciones)
    End Function

    Public Function Empleados_I(ByVal TipoDocEmpleado As String, ByVal NroDocEmpleado As String, ByVal Nombre As String, ByVal Direccion As String,
                                ByVal Telefono As String, ByVal Activo As Boolean, ByVal Vendedor As Boolean, ByVal Email As String) As String
        ' No numeric identifier column is written. The row starts with TipoDocEmpleado and
        ' NroDocEmpleado, the same column names that appear in ColumnasClientes.
        Return Insertar("Empleados", "TipoDocEmpleado,NroDocEmpleado,Nombre,Direccion,Telefono,Activo,Vendedor,Email", TipoDocEmpleado, NroDocEmpleado, Nombre,
                        Direccion, Telefono, Activo, Vendedor, Email)
    End Function

    Public Function Clientes_I(ByVal IdCliente As Long, ByVal CodigoCliente As Long, ByVal Nombre As String, ByVal NombreFantasia As String, ByVal Direccion As String,
                               ByVal CodPostal As Integer, ByVal Telefono As String, ByVal FechaAlta As Date, ByVal IdZona As Integer, ByVal Email As String,
                               ByVal Celular As String, ByVal Fax As String, ByVal Contacto As String, ByVal Observaciones As String, ByVal DireccionEntrega As String,
                               ByVal IdLocalidad As Integer, ByVal FechaUltimaCompra As Date, ByVal FechaModificacion As Date, ByVal LimiteCredito As Double,
                               ByVal DiasCredito As Integer, ByVal IdListaPrecio As Integer, ByVal TipoIVA As Short, ByVal Cuit As String, ByVal TipoDocEmpleado As String,
                               ByVal NroDocEmpleado As String, ByVal IngresosBrutos As String, ByVal Descuento As Integer, ByVal Categoria As String, ByVal Recargo As Double,
                               ByVal IdTransportista As Integer, ByVal IdFormaPago As Integer, ByVal IdCondicionVenta As Integer, ByVal Activo As Boolean, ByVal Web As String,
                               ByVal DiasVisita As Integer, ByVal IdRepartidor As Integer, ByVal HorarioEntrega As String, ByVal Bloqueado As Boolean, ByVal ExentoIIBB As Boolean,
                               ByVal AgenteRetencion As Boolean, ByVal PorcentajeIIBB As Integer, ByVal PorcentajePercepcion As Integer, ByVal SaldoInicial As Double,
                               ByVal SaldoActual As Double, ByVal CantidadCuotas As Integer, ByVal IdSucursal As Integer, ByVal Barrio As String, ByVal Referencia As String,
                               ByVal TipoDocumento As String, ByVal NumeroDocumento As Long, ByVal IdClientePadre As Integer, ByVal CodigoExterno As String,
                               ByVal Puntos As Integer) As String
        ' Appends IdClientePadre, CodigoExterno and Puntos after ColumnasClientes, so those three
        ' arguments must stay last. Several amounts here are Double or Integer instead of Decimal,
        ' and they are bound with those types.
        Return Insertar("Clientes", ColumnasClientes & ",IdClientePadre,CodigoExterno,Puntos", IdCliente, CodigoCliente, Nombre, NombreFantasia, Direccion, CodPostal,
                        Telefono, FechaAlta, IdZona, Email, Celular, Fax, Contacto, Observaciones, DireccionEntrega, IdLocalidad, FechaUltimaCompra, FechaModificacion,
                        LimiteCredito, DiasCredito, IdListaPrecio, TipoIVA, Cuit, TipoDocEmpleado, NroDocEmpleado, IngresosBrutos, Descuento, Categoria, Recargo,
                        IdTransportista, IdFormaPago, IdCondicionVenta, Activo, Web, DiasVisita, IdRepartidor, HorarioEntrega, Bloqueado, ExentoIIBB, AgenteRetencion,
                        PorcentajeIIBB, PorcentajePercepcion, SaldoInicial, SaldoActual, CantidadCuotas, IdSucursal, Barrio, Referencia, TipoDocumento, NumeroDocumento,
                        IdClientePadre, CodigoExterno, Puntos)
    End Function

    Public Function Clientes_U(ByVal IdCliente As Long, ByVal CodigoCliente As Long, ByVal Nombre As String, ByVal NombreFantasia As String, ByVal Direccion As String,
                               ByVal CodPostal As Integer, ByVal Telefono As String, ByVal FechaAlta As Date, ByVal IdZona As Integer, ByVal Email As String,
                               ByVal Celular As String, ByVal Fax As String, ByVal Contacto As String, ByVal Observaciones As String, ByVal DireccionEntrega As String,
                               ByVal IdLocalidad As Integer, ByVal FechaUltimaCompra As Date, ByVal FechaModificacion As Date, ByVal LimiteCredito As Double,
                               ByVal DiasCredito As Integer, ByVal IdListaPrecio As Integer, ByVal TipoIVA As Short, ByVal Cuit As String, ByVal TipoDocEmpleado As String,
                               ByVal NroDocEmpleado As String, ByVal IngresosBrutos As String, ByVal Descuento As Integer, ByVal Categoria As String, ByVal Recargo As Double,
                               ByVal IdTransportista As Integer, ByVal IdFormaPago As Integer, ByVal IdCondicionVenta As Integer, ByVal Activo As Boolean, ByVal Web As String,
                               ByVal DiasVisita As Integer, ByVal IdRepartidor As Integer, ByVal HorarioEntrega As String, ByVal Bloqueado As Boolean, ByVal ExentoIIBB As Boolean,
                               ByVal AgenteRetencion As Boolean, ByVal PorcentajeIIBB As Integer, ByVal PorcentajePercepcion As Integer, ByVal SaldoInicial As Double,
                               ByVal SaldoActual As Double, ByVal CantidadCuotas As Integer, ByVal IdSucursal As Integer, ByVal Barrio As String, ByVal Referencia As String,
                               ByVal TipoDocumento As String, ByVal NumeroDocumento As Long) As String
        ' Keyed on IdCliente. Every other column of ColumnasClientes is rewritten, including
        ' CodigoCliente, FechaAlta and SaldoInicial. IdClientePadre, CodigoExterno and Puntos keep
        ' their stored values. All the dates are Date-typed, so none of them can be set to NULL
        ' through this builder.
        Return Actualizar("Clientes", 1, ColumnasClientes, IdCliente, CodigoCliente, Nombre, NombreFantasia, Direccion, CodPostal, Telefono, FechaAlta, IdZona, Email,
                          Celular, Fax, Contacto, Observaciones, DireccionEntrega, IdLocalidad, FechaUltimaCompra, FechaModificacion, LimiteCredito, DiasCredito,
                          IdListaPrecio, TipoIVA, Cuit, TipoDocEmpleado, NroDocEmpleado, IngresosBrutos, Descuento, Categoria, Recargo, IdTransportista, IdFormaPago,
                          IdCondicionVenta, Activo, Web, DiasVisita, IdRepartidor, HorarioEntrega, Bloqueado, ExentoIIBB, AgenteRetencion, PorcentajeIIBB,
                          PorcentajePercepcion, SaldoInicial, SaldoActual, CantidadCuotas, IdSucursal, Barrio, Referencia, TipoDocumento, NumeroDocumento)
    End Function

End Module
