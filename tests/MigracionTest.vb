''' <summary>
''' "Migrar datos" en cada solapa, como lo hace el usuario: Conexion SQL, Cargar Información sobre los
''' .DBF de Dbf.EscribirOrigen, Migrar datos respondiendo los mensajes, y SIGA leído con SqlClient.
''' </summary>
Public Class MigracionTest

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own freshly named SIGA
    ''' catalog.
    ''' </summary>
    Private ReadOnly _conexion As String = ConexionNueva()

    ''' <summary>
    ''' Brings a form to the state a user reaches before migrating: source DBFs written, SQL
    ''' connection set, information loaded.
    ''' </summary>
    Private Function Cargado() As Migrador_Nativo.Migrador
        Dim origen = CarpetaNueva()
        EscribirOrigen(origen)
        Dim f = AbrirMigrador(origen)
        ' The connection string is typed into the InputBox that the SQL button opens and accepted
        ' with OK.
        Responder(AddressOf f.cmdSql.PerformClick, _conexion)
        ' No answers are queued, so any dialog opened while loading is answered with Cancel.
        Responder(AddressOf f.btnCargarInfo.PerformClick)
        Return f
    End Function

    Private Sub Migrar(ByVal f As Migrador_Nativo.Migrador, ByVal solapa As TabPage, ByVal ParamArray respuestas() As Object)
        f.tbcPrincipal.SelectedTab = solapa
        ' With no answers given, the first dialog gets OK and any later ones get Cancel; Mensajes
        ' then holds only this run's dialogs, because Responder clears it.
        Responder(AddressOf f.btnMigrarDatos.PerformClick, If(respuestas.Length = 0, {DialogResult.OK}, respuestas))
    End Sub

    Private Function Filas(ByVal sql As String) As String()
        ' Each row becomes its values joined by "|"; DBNull gives an empty field, and Decimal goes
        ' through Double so that 10.50 prints as "10.5" with a dot in any culture.
        Return Leer(_conexion, sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(If(TypeOf v Is Decimal, CDbl(v), v), Globalization.CultureInfo.InvariantCulture)))).ToArray
    End Function

    <Fact>
    Public Sub MigraMarcas()
        Dim f = Cargado()
        Migrar(f, f.tbpMarcas)
        Assert.Equal({"2 Marcas fueron migradas con exito!!!!"}, Mensajes)
        Assert.Equal({"1|ACME", "2|ZETA"}, Filas("SELECT IdMarca, Descripcion FROM Marcas ORDER BY IdMarca"))
        f.Close()
    End Sub

    <Fact>
    Public Sub MigraRubrosYSubRubros()
        Dim f = Cargado()
        Migrar(f, f.tbpRubros)
        ' The second run must not duplicate rows: Rubros still holds one row and SubRubros three,
        ' while the message reports 3.
        Migrar(f, f.tbpRubros)
        Assert.Equal({"3 Rubros fueron migrados con exito!!!!"}, Mensajes)
        Assert.Equal({"12|HERRAMIENTAS"}, Filas("SELECT IdRubro, Descripcion FROM Rubros"))
        Assert.Equal({"1200|12|HERRAMIENTAS", "1205|12|MARTILLOS", "1301|13|TORNILLOS"}, Filas("SELECT IdSubRubro, IdRubro, Descripcion FROM SubRubros ORDER BY IdSubRubro"))
        f.Close()
    End Sub

    ''' <summary>
    ''' Adds branches 1 and 2, migrates Marcas, Rubros and Proveedores in that order, and then
    ''' migrates Productos using the radio button that modo picks; antes can edit the loaded
    ''' Productos table first.
    ''' </summary>
    Private Function ProductosCon(ByVal modo As Func(Of Migrador_Nativo.Migrador, RadioButton), Optional ByVal antes As Action(Of DataTable) = Nothing) As Migrador_Nativo.Migrador
        Dim f = Cargado()
        ' An INSERT run through Leer returns an empty table.
        Leer(_conexion, "INSERT INTO Sucursales (IdSucursal, Descripcion) VALUES (1, 'Central')")
        Leer(_conexion, "INSERT INTO Sucursales (IdSucursal, Descripcion) VALUES (2, 'Norte')")
        Migrar(f, f.tbpMarcas)
        Migrar(f, f.tbpRubros)
        Migrar(f, f.tbpProveedores)
        modo(f).Checked = True
        If antes IsNot Nothing Then antes(f.DSMigrador.Tables("Productos"))
        Migrar(f, f.tbpProductos)
        Assert.Equal({"2 Productos fueron migrados con exito!!!!"}, Mensajes)
        Return f
    End Function

    <Fact>
    Public Sub MigraProductosConTodo()
        Dim f = ProductosCon(Function(m) m.rdbProductosYRelacionados)
        Assert.Equal({"A1|MARTILLO Ñ|1|12|1205|10.5|SI", "A2|TORNILLO|100|9999|9999|21|NO"}, Filas("SELECT IdProducto, Descripcion, IdMarca, IdRubro, IdSubRubro, PorcentajeIva, IvaIncluido FROM Productos ORDER BY IdProducto"))
        ' Each product gets one row per branch, so two products times two branches gives four
        ' rows.
        Assert.Equal({"A1|1|60|50.25|8|11|22", "A1|2|60|50.25|8|11|22", "A2|1|7|5|4|0|0", "A2|2|7|5|4|0|0"}, Filas("SELECT IdProducto, IdSucursal, CostoLista, CostoReposicion, StockMinimo, StockOptimo, StockMaximo FROM ProductosSucursales ORDER BY IdProducto, IdSucursal"))
        Assert.Equal({"A1|1|100.5", "A1|2|100.5", "A2|1|10", "A2|2|10"}, Filas("SELECT IdProducto, IdSucursal, Precio FROM ProductosSucursalesPrecios ORDER BY IdProducto, IdSucursal"))
        ' A1 has links to suppliers 1 and 2 and A2 only to supplier 2, which gives three rows.
        Assert.Equal({"1|A1|M-1|60|-5", "2|A1|M-1|0|0", "2|A2|T-2|7|0"}, Filas("SELECT IdProveedor, IdProducto, CodigoProductoProveedor, CostoLista, Descuento1 FROM ProductosProveedores ORDER BY IdProveedor, IdProducto"))
        f.Close()
    End Sub

    <Fact>
    Public Sub ProductoConFechaDeCostoIlegibleTomaLaDeHoy()
        ' Replacing the column drops FECHACOSTO for every row, and A1 is then given an empty
        ' string.
        Dim f = ProductosCon(Function(m) m.rdbProductosYRelacionados,
                             Sub(productos)
                                 ' FECHACOSTO como campo de texto, vacío en A1.
                                 productos.Columns.Remove("FECHACOSTO")
                                 productos.Columns.Add("FECHACOSTO", GetType(String))
                                 productos.Rows(0)("FECHACOSTO") = ""
                             End Sub)
        ' Only the date part of FechaModificacion is compared, so the time of the run does not
        ' matter.
        Assert.Equal(Date.Today, CDate(Leer(_conexion, "SELECT FechaModificacion FROM ProductosSucursales WHERE IdProducto = 'A1'").Rows(0)(0)).Date)
        f.Close()
    End Sub

    <Fact>
    Public Sub MigraSoloProductos()
        Dim f = ProductosCon(Function(m) m.rdbProductos)
        Assert.Equal({"A1", "A2"}, Filas("SELECT IdProducto FROM Productos ORDER BY IdProducto"))
        ' With only products selected, neither the branch table nor the supplier table gets rows.
        Assert.Empty(Filas("SELECT * FROM ProductosSucursales"))
        Assert.Empty(Filas("SELECT * FROM ProductosProveedores"))
        f.Close()
    End Sub

    <Fact>
    Public Sub MigraSoloProveedoresHabitualesDeProductosExistentes()
        Dim f = ProductosCon(Function(m) m.rdbProductos)
        ' A second run on the same form, with only the usual-suppliers option checked, adds
        ' supplier links for the products already migrated and still no branch rows.
        f.rdbProductosProveedoresHabituales.Checked = True
        Migrar(f, f.tbpProductos)
        Assert.Equal({"1|A1|M-1|60|-5", "2|A1|M-1|0|0", "2|A2|T-2|7|0"}, Filas("SELECT IdProveedor, IdProducto, CodigoProductoProveedor, CostoLista, Descuento1 FROM ProductosProveedores ORDER BY IdProveedor, IdProducto"))
        Assert.Empty(Filas("SELECT * FROM ProductosSucursales"))
        f.Close()
    End Sub

    <Fact>
    Public Sub MigraLocalidades()
        Dim f = Cargado()
        Migrar(f, f.tbpLocalidades)
        Assert.Equal({"2 Localidades fueron migradas con exito!!!!"}, Mensajes)
        Assert.Equal({"2000|SF|ROSARIO", "5000|CB|CORDOBA"}, Filas("SELECT IdLocalidad, IdProvincia, Descripcion FROM Localidades ORDER BY IdLocalidad"))
        f.Close()
    End Sub

    <Fact>
    Public Sub MigraClientes()
        Dim f = Cargado()
        Migrar(f, f.tbpClientes)
        ' The loaded row is changed between the two runs, so the name read back shows that the
        ' second run updates client 2 rather than inserting it.
        f.DSMigrador.Tables("Clientes").Rows(0)("NOMBRE") = "PEREZ JUAN CARLOS"
        Migrar(f, f.tbpClientes)
        Assert.Equal({"2 Clientes fueron migrados con exito!!!!"}, Mensajes)
        ' Empty source fields come back as empty fields, for example client 3's Cuit; client 2 has
        ' no document type and number 0.
        Assert.Equal({"2|PEREZ JUAN CARLOS|JP|2000|2|20111111112||0", "3|GOMEZ ANA||3000|1||DNI|11111111"}, Filas("SELECT IdCliente, Nombre, NombreFantasia, CodPostal, TipoIVA, Cuit, TipoDocumento, NumeroDocumento FROM Clientes ORDER BY IdCliente"))
        ' The category, the employee and the "A Definir" localities for postal codes 2000 and 3000
        ' are created by the client migration itself.
        Assert.Equal({"1|General"}, Filas("SELECT IdCategoria, Descripcion FROM Categorias"))
        Assert.Equal({"COD|1|Empresa"}, Filas("SELECT TipoDocEmpleado, NroDocEmpleado, Nombre FROM Empleados"))
        Assert.Equal({"2000|SF|A Definir", "3000|SF|A Definir"}, Filas("SELECT IdLocalidad, IdProvincia, Descripcion FROM Localidades ORDER BY IdLocalidad"))
        f.Close()
    End Sub

    <Fact>
    Public Sub MigraProveedores()
        Dim f = Cargado()
        Migrar(f, f.tbpProveedores)
        ' Rows(1) is provider 2, whose new name must replace the one stored by the first run.
        f.DSMigrador.Tables("Proveedores").Rows(1)("NOMBRE") = "PROVEEDOR DOS SRL"
        Migrar(f, f.tbpProveedores)
        Assert.Equal({"2 Proveedores fueron migrados con exito!!!!"}, Mensajes)
        Assert.Equal({"1|PROVEEDOR UNO|2000|20111111112|2|1|P0001", "2|PROVEEDOR DOS SRL|2000||6|3|P0002"}, Filas("SELECT IdProveedor, RazonSocial, IdLocalidad, Cuit, IdCondicionIva, IdCondicionGanancias, IdProveedorNativo FROM Proveedores ORDER BY IdProveedor"))
        Assert.Equal({"1|General"}, Filas("SELECT IdCategoria, Descripcion FROM CategoriasProveedores"))
        Assert.Equal({"1|Mercadería"}, Filas("SELECT IdRubro, Descripcion FROM RubrosCompras"))
        f.Close()
    End Sub

    <Fact>
    Public Sub MigraTransportes()
        Dim f = Cargado()
        Migrar(f, f.tbpTransportes)
        ' Running twice still leaves exactly two carriers, and the same placeholder localities
        ' that clients create.
        Migrar(f, f.tbpTransportes)
        Assert.Equal({"2 Transportes fueron migrados con exito!!!!"}, Mensajes)
        Assert.Equal({"361|EXPRESO SUR|2000|30111111118|2", "362|FLETES NORTE|3000||4"}, Filas("SELECT IdTransportista, Nombre, IdLocalidad, Cuit, IdCondicionIva FROM Transportistas ORDER BY IdTransportista"))
        Assert.Equal({"2000|SF|A Definir", "3000|SF|A Definir"}, Filas("SELECT IdLocalidad, IdProvincia, Descripcion FROM Localidades ORDER BY IdLocalidad"))
        f.Close()
    End Sub

    <Fact>
    Public Sub UnaFilaQueFallaSeRegistraYNoConfirmarDeshaceTodo()
        Dim f = Cargado()
        ' Answers "sigue?" with sigue, the confirmation with No and the closing notice with OK;
        ' exactly those three dialogs are expected, and the table must stay empty.
        Dim noSeGraba = Sub(solapa As TabPage, tabla As String, sigue As DialogResult, confirmacion As String)
                            Migrar(f, solapa, sigue, DialogResult.No, DialogResult.OK)
                            Assert.EndsWith(" sigue?", Mensajes(0))
                            Assert.Equal({confirmacion, "No se grabaron los registros"}, Mensajes.Skip(1))
                            Assert.Empty(Filas("SELECT * FROM " & tabla))
                        End Sub
        ' A null NOMBRE makes the second provider's row fail during the run.
        f.DSMigrador.Tables("Proveedores").Rows(1)("NOMBRE") = DBNull.Value
        noSeGraba(f.tbpProveedores, "Proveedores", DialogResult.Yes, "No se migraron 1 Proveedores. Confirma la actualización ?")
        ' The log is read from the current folder that AbrirMigrador set, and it must contain the
        ' count query run against Proveedores.
        Assert.Contains("SELECT COUNT(*) as registros from Proveedores", File.ReadAllText("Migrador_Log.txt"))
        ' Declining also leaves no default provider category, unlike a successful run that stores
        ' "1|General".
        Assert.Empty(Filas("SELECT * FROM CategoriasProveedores"))
        ' "No" a "sigue?" corta la corrida, y la fila que falló cuenta igual para la confirmación.
        f.DSMigrador.Tables("Productos").Rows(0)("DESCRIP") = DBNull.Value
        ' The Productos confirmation is matched without the accent that the other two texts carry.
        noSeGraba(f.tbpProductos, "Productos", DialogResult.No, "No se migraron 1 Productos. Confirma la actualizacion ?")
        ' An eleven-digit postal code makes the first client's row fail.
        f.DSMigrador.Tables("Clientes").Rows(0)("CODPOS") = "99999999999"
        noSeGraba(f.tbpClientes, "Clientes", DialogResult.No, "No se migraron 1 Clientes. Confirma la actualización ?")
        f.Close()
    End Sub

    <Fact>
    Public Sub TipoIvaDesconocidoNoHeredaElAnteriorYSinCuitNoFalla()
        Dim f = Cargado()
        ' Client 3 gets the unknown type "X" and must end up with 0, not the 2 stored for the
        ' client before it.
        f.DSMigrador.Tables("Clientes").Rows(1)("TIPOIVA") = "X"
        ' Provider 1's empty IVA field leaves its Cuit empty, and its row is still written with
        ' condition 2.
        f.DSMigrador.Tables("Proveedores").Rows(0)("IVA") = ""
        f.DSMigrador.Tables("Proveedores").Rows(1)("TIPOIVA") = ""
        f.DSMigrador.Tables("Transportes").Rows(1)("TIPOIVA") = "Z"
        Migrar(f, f.tbpClientes)
        Migrar(f, f.tbpProveedores)
        Migrar(f, f.tbpTransportes)
        Assert.Equal({"2|2", "3|0"}, Filas("SELECT IdCliente, TipoIVA FROM Clientes ORDER BY IdCliente"))
        ' Provider 2's empty TIPOIVA gives condition 0, and neither provider has a Cuit.
        Assert.Equal({"1||2", "2||0"}, Filas("SELECT IdProveedor, Cuit, IdCondicionIva FROM Proveedores ORDER BY IdProveedor"))
        ' Carrier 362's unknown "Z" gives 0 and does not carry over 361's condition 2.
        Assert.Equal({"361|2", "362|0"}, Filas("SELECT IdTransportista, IdCondicionIva FROM Transportistas ORDER BY IdTransportista"))
        f.Close()
    End Sub

End Class
