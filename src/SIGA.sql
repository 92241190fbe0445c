-- Esquema de SIGA: las tablas que lee y escribe la migración. SQL que aceptan SQL Server y SQLite.
CREATE TABLE Marcas (IdMarca int NOT NULL PRIMARY KEY, Descripcion nvarchar(60), Estado int);
CREATE TABLE Rubros (IdRubro int NOT NULL PRIMARY KEY, Descripcion nvarchar(60));
CREATE TABLE SubRubros (IdSubRubro int NOT NULL PRIMARY KEY, IdRubro int, Descripcion nvarchar(60));
CREATE TABLE Productos (IdProducto nvarchar(15) NOT NULL PRIMARY KEY, Descripcion nvarchar(60), IdUnidadMedida int, CodigoAlternativo nvarchar(50),
  IdMarca int, IdModelo int, IdRubro int, IdSubRubro int, IdTipoProducto int, TipoImpuesto nvarchar(10), PorcentajeIva decimal(18,4), ImpuestoInterno decimal(18,4),
  Activo bit, Vendible bit, Compuesto bit, Fraccionable bit, Observaciones nvarchar(255), Importado bit, Pesable bit, DescripcionAmpliada nvarchar(300),
  Seriado bit, ConVencimiento bit, Comprable bit, ControlaStock bit, IdMoneda int, Discontinuado bit, EnOferta bit, Destacado bit, Ubicacion nvarchar(50),
  Medida nvarchar(50), Color nvarchar(50), Talle nvarchar(50), Peso decimal(18,4), PrecioPorLista bit, CantidadMinima int, CantidadMaxima int, PuntoPedido int,
  Imagen nvarchar(255), Garantia nvarchar(50), ImprimeEtiqueta bit, Insumo bit, Servicio bit, Kit bit, UnidadCompra nvarchar(50), VentaWeb bit,
  FactorConversion decimal(18,4), IdProveedor bigint, CodigoProveedor nvarchar(50), PartidaArancelaria nvarchar(50), Consignacion bit,
  DescuentoCosto1 decimal(18,4), DescuentoCosto2 decimal(18,4), DescuentoCosto3 decimal(18,4), DescuentoPrecio1 decimal(18,4), DescuentoPrecio2 decimal(18,4),
  DescuentoPrecio3 decimal(18,4), PrecioLibre bit, FechaAlta datetime, FechaBaja datetime, Alto decimal(18,4), Ancho decimal(18,4), Largo decimal(18,4),
  Volumen decimal(18,4), DiasReposicion int, IvaIncluido nvarchar(2));
CREATE TABLE ProductosProveedores (IdProveedor bigint NOT NULL, IdProducto nvarchar(15) NOT NULL, CodigoProductoProveedor nvarchar(50), IdMoneda int,
  FechaUltimaCompra datetime, CostoLista decimal(18,4), Descuento1 decimal(18,4), Descuento2 decimal(18,4), Descuento3 decimal(18,4), Descuento4 decimal(18,4),
  Descuento5 decimal(18,4), PlazoEntrega int, PRIMARY KEY (IdProveedor, IdProducto));
CREATE TABLE Sucursales (IdSucursal int NOT NULL PRIMARY KEY, Descripcion nvarchar(60));
CREATE TABLE ProductosSucursales (IdProducto nvarchar(15) NOT NULL, IdSucursal int NOT NULL, CostoLista decimal(18,4), CostoReposicion decimal(18,4),
  StockMinimo decimal(18,4), StockActual decimal(18,4), StockOptimo decimal(18,4), StockMaximo decimal(18,4), Usuario nvarchar(50), FechaModificacion datetime,
  PRIMARY KEY (IdProducto, IdSucursal));
CREATE TABLE ProductosSucursalesPrecios (IdProducto nvarchar(15) NOT NULL, IdSucursal int NOT NULL, IdListaPrecio int NOT NULL, Precio decimal(18,4),
  FechaModificacion datetime, Usuario nvarchar(50), PRIMARY KEY (IdProducto, IdSucursal, IdListaPrecio));
CREATE TABLE Localidades (IdLocalidad int NOT NULL PRIMARY KEY, IdProvincia nvarchar(2), Descripcion nvarchar(60));
CREATE TABLE CategoriasProveedores (IdCategoria int NOT NULL PRIMARY KEY, Descripcion nvarchar(60));
CREATE TABLE RubrosCompras (IdRubro int NOT NULL PRIMARY KEY, Descripcion nvarchar(60));
CREATE TABLE Proveedores (IdProveedor bigint NOT NULL PRIMARY KEY, CodigoProveedor bigint, NombreFantasia nvarchar(100), IdTipoProveedor int,
  RazonSocial nvarchar(100), Direccion nvarchar(100), IdLocalidad int, Cuit nvarchar(11), Telefono nvarchar(100), Celular nvarchar(100), IdCondicionIva int,
  Contacto nvarchar(100), Email nvarchar(50), Fax nvarchar(50), IdCategoria int, IdRubro int, IdFormaPago int, Activo bit, Exento bit, DiasPago int,
  Observaciones nvarchar(255), LimiteCredito decimal(18,4), IdCondicionGanancias int, AgenteRetencion bit, FechaAlta datetime, FechaModificacion datetime,
  FechaUltimaCompra datetime, Bloqueado bit, SaldoInicial decimal(18,4), RetieneIIBB bit, PorcentajeIIBB decimal(18,4), NroIIBB bigint, FechaBaja datetime,
  IdProveedorNativo nvarchar(15));
CREATE TABLE Transportistas (IdTransportista int NOT NULL PRIMARY KEY, Nombre nvarchar(100), Direccion nvarchar(100), IdLocalidad int, Cuit nvarchar(20),
  Telefono nvarchar(100), IdCondicionIva int, Email nvarchar(50));
CREATE TABLE Clientes (IdCliente bigint NOT NULL PRIMARY KEY, CodigoCliente bigint, Nombre nvarchar(100), NombreFantasia nvarchar(100), Direccion nvarchar(100),
  CodPostal int, Telefono nvarchar(100), FechaAlta datetime, IdZona int, Email nvarchar(50), Celular nvarchar(100), Fax nvarchar(50), Contacto nvarchar(100),
  Observaciones nvarchar(255), DireccionEntrega nvarchar(100), IdLocalidad int, FechaUltimaCompra datetime, FechaModificacion datetime, LimiteCredito float,
  DiasCredito int, IdListaPrecio int, TipoIVA smallint, Cuit nvarchar(11), TipoDocEmpleado nvarchar(3), NroDocEmpleado nvarchar(15), IngresosBrutos nvarchar(20),
  Descuento int, Categoria nvarchar(60), Recargo float, IdTransportista int, IdFormaPago int, IdCondicionVenta int, Activo bit, Web nvarchar(100), DiasVisita int,
  IdRepartidor int, HorarioEntrega nvarchar(50), Bloqueado bit, ExentoIIBB bit, AgenteRetencion bit, PorcentajeIIBB int, PorcentajePercepcion int,
  SaldoInicial float, SaldoActual float, CantidadCuotas int, IdSucursal int, Barrio nvarchar(60), Referencia nvarchar(100), TipoDocumento nvarchar(3),
  NumeroDocumento bigint, IdClientePadre int, CodigoExterno nvarchar(20), Puntos int);
CREATE TABLE Categorias (IdCategoria int NOT NULL PRIMARY KEY, Descripcion nvarchar(60), Descuento decimal(18,4), Recargo decimal(18,4), Observaciones nvarchar(255));
CREATE TABLE Empleados (TipoDocEmpleado nvarchar(3) NOT NULL, NroDocEmpleado nvarchar(15) NOT NULL, Nombre nvarchar(100), Direccion nvarchar(100),
  Telefono nvarchar(100), Activo bit, Vendedor bit, Email nvarchar(50), PRIMARY KEY (TipoDocEmpleado, NroDocEmpleado));
