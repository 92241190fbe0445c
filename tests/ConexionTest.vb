''' <summary>
''' Migrates a Marcas table built in memory to the database answered at the cmdSql prompt, then
''' answers that prompt with an empty string and migrates again after renaming the first brand. The
''' final read expects exactly two rows: IdMarca 1 as "ACME SA" and IdMarca 2 as "ZETA" without its
''' "002 " prefix. The second run therefore updated existing rows instead of adding new ones.
''' </summary>
Public Class ConexionTest

    <Fact>
    Public Sub ConexionSqlConUsuarioMigraMarcasYUnaRespuestaVaciaLaConserva()
        Dim conexion = ConexionNueva()
        Dim f = AbrirMigrador("")
        Try
            Responder(AddressOf f.cmdSql.PerformClick, conexion)
            Dim marcas = f.DSMigrador.Tables.Add("Marcas")
            marcas.Columns.Add("NUMERO", GetType(Double))
            marcas.Columns.Add("DESCRIP", GetType(String))
            marcas.Rows.Add(1, "ACME")
            marcas.Rows.Add(2, "002 ZETA")
            f.tbcPrincipal.SelectedTab = f.tbpMarcas
            Responder(AddressOf f.btnMigrarDatos.PerformClick, DialogResult.OK)
            Assert.Equal({"2 Marcas fueron migradas con exito!!!!"}, Mensajes)

            Responder(AddressOf f.cmdSql.PerformClick, "")
            marcas.Rows(0)("DESCRIP") = "ACME SA"
            Responder(AddressOf f.btnMigrarDatos.PerformClick, DialogResult.OK)
            Assert.Equal("2 Marcas fueron migradas con exito!!!!", Mensajes.Last)
            Dim siga = Leer(conexion, "SELECT IdMarca, Descripcion FROM Marcas ORDER BY IdMarca")
            Assert.Equal({"1 ACME SA", "2 ZETA"}, siga.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)))
        Finally
            f.Close()
        End Try
    End Sub

End Class
