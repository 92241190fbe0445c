''' <summary>
''' Tests the "Cargar Información" button and the folder picker of the migrator form against the
''' tables that EscribirOrigen writes. A full load is compared grid by grid and status strip by
''' status strip, and some decoded values are spot-checked. An empty folder path must leave no
''' message, no grid data and no "trabajo" folder. The folder dialog is answered first with OK and
''' then with Cancel.
''' </summary>
Public Class CargaTest

    <Fact>
    Public Sub CargarInformacionLlenaCadaSolapaConSuCantidad()
        Dim origen = CarpetaNueva()
        EscribirOrigen(origen)
        Dim f = AbrirMigrador(origen)
        Try
            Responder(AddressOf f.btnCargarInfo.PerformClick)
            Assert.Empty(Mensajes)
            ' Each count equals the rows passed to Escribir for that table, so the deleted record
            ' that Escribir appends to every table must not reach any grid.
            Dim esperado = {(f.dgvMarcas, f.stsEstadoMarcas, 2), (f.dgvRubros, f.stsEstadoRubros, 3), (f.dgvProductos, f.stsEstadoProductos, 2),
                            (f.dgvLocalidades, f.stsEstadoLocalidades, 2), (f.dgvClientes, f.stsEstadoClientes, 2),
                            (f.dgvProveedores, f.stsEstadoProveedores, 2), (f.dgvTransportes, f.stsEstadoTransportistas, 2)}
            For Each e In esperado
                Assert.Equal(e.Item3, CType(e.Item1.DataSource, DataTable).Rows.Count)
                Assert.Contains(e.Item2.Items.Cast(Of ToolStripItem), Function(i) i.Text = e.Item3 & " Registros")
            Next
            Dim productos = f.DSMigrador.Tables("Productos")
            ' The last letter was written in code page 850, so this only passes if the text is
            ' decoded with that page.
            Assert.Equal("MARTILLO Ð", productos.Rows(0)("DESCRIP"))
            Assert.Equal(12.05, productos.Rows(0)("SUBRUBRO"))
            ' FECHACOSTO was stored as yyyyMMdd text, and the blank field of the second article
            ' must come back as DBNull rather than as a date.
            Assert.Equal(#3/1/2020#, productos.Rows(0)("FECHACOSTO"))
            Assert.Equal(DBNull.Value, productos.Rows(1)("FECHACOSTO"))
            Assert.Equal("cliente antiguo", f.DSMigrador.Tables("Clientes").Rows(0)("OBSERV"))
            Assert.Equal(3, f.DSMigrador.Tables("ProductosStock").Rows.Count)
            Assert.True(File.Exists(Path.Combine("trabajo", "PROVEDOR.DBT")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CargarInformacionSinCarpetaNoHaceNada()
        Dim f = AbrirMigrador("")
        Try
            Responder(AddressOf f.btnCargarInfo.PerformClick)
            Assert.Empty(Mensajes)
            Assert.Null(f.dgvMarcas.DataSource)
            Assert.False(Directory.Exists("trabajo"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BuscarCarpetaPoneLaElegidaYCancelarLaVacia()
        Dim carpeta = CarpetaNueva()
        Dim f = AbrirMigrador(carpeta)
        Try
            f.fbdCarpeta.SelectedPath = carpeta
            Responder(AddressOf f.btnBuscarCarpeta.PerformClick, DialogResult.OK)
            Assert.Equal(carpeta, f.txtCarpeta.Text)
            Responder(AddressOf f.btnBuscarCarpeta.PerformClick, DialogResult.Cancel)
            Assert.Equal("", f.txtCarpeta.Text)
        Finally
            f.Close()
        End Try
    End Sub

End Class
