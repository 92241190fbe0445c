Imports System.Data.Common
' Carga del formulario, sus botones, el acceso a SIGA y la migración de Marcas y Rubros.

Partial Public Class Migrador
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each migration tab has its own status strip with an info label, a progress bar and a
    ''' record-count label. btnCargarInfo_Click fills the count labels after loading. The migration
    ''' methods shown here drive the shared pgb bar instead of these per-tab bars.
    ''' </summary>
    Protected Friend WithEvents stsEstadoMarcas As System.Windows.Forms.StatusStrip
    Protected Friend WithEvents tssInfoMarcas As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tspBarraMarcas As System.Windows.Forms.ToolStripProgressBar
    Protected WithEvents tssRegistrosMarcas As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents stsEstadoRubros As System.Windows.Forms.StatusStrip
    Protected Friend WithEvents tssInfoRubros As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tspBarraRubros As System.Windows.Forms.ToolStripProgressBar
    Protected WithEvents tssRegistrosRubros As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents stsEstadoLocalidades As System.Windows.Forms.StatusStrip
    Protected Friend WithEvents tssInfoLocalidades As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tspBarraLocalidades As System.Windows.Forms.ToolStripProgressBar
    Protected WithEvents tssRegistrosLocalidades As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents stsEstadoClientes As System.Windows.Forms.StatusStrip
    Protected Friend WithEvents tssInfoClientes As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tspBarraClientes As System.Windows.Forms.ToolStripProgressBar
    Protected WithEvents tssRegistrosClientes As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents stsEstadoProveedores As System.Windows.Forms.StatusStrip
    Protected Friend WithEvents tssInfoProveedores As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tspBarraProveedores As System.Windows.Forms.ToolStripProgressBar
    Protected WithEvents tssRegistrosProveedores As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents stsEstadoTransportistas As System.Windows.Forms.StatusStrip
    Protected Friend WithEvents tssInfoTransportes As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tspBarraTransportistas As System.Windows.Forms.ToolStripProgressBar
    Protected WithEvents tssRegistrosTransportes As System.Windows.Forms.ToolStripStatusLabel

    ''' <summary>
    ''' Runs once when the form loads. It adds the version to the title, replaces the thread
    ''' culture, flashes the splash screen, hides the settings tab and reads the folder settings
    ''' from Settings.txt.
    ''' </summary>
    Private Sub Migrador_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Muestra en el título de la pantalla principal, el nro. de versión de la aplicación.
        Me.Text = Me.Text & " - Version: " & My.Application.Info.Version.ToString

        ' se trata de configurar la cultura actual del Thread
        Dim cul As System.Globalization.CultureInfo = CType(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo)
        ' variable para modificar el formato de números

        Dim nfi As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.ToString(), False).NumberFormat
        ' configuramos el punto como separador de decimales
        nfi.NumberDecimalSeparator = "."
        ' configuramos la coma como separador de miles
        nfi.NumberGroupSeparator = ","
        ' y configuramos dos decimales de formato
        nfi.NumberDecimalDigits = 2
        ' Currency formatting gets the same separators and digits, so currency and plain numbers
        ' format alike.
        nfi.CurrencyDecimalDigits = 2
        nfi.CurrencyDecimalSeparator = "."
        nfi.CurrencyGroupSeparator = ","

        cul.NumberFormat = nfi
        ' configuramos la fecha con formato corto y el separador /
        cul.DateTimeFormat.DateSeparator = "/"
        ' The short date pattern makes day/month/year the order used when short dates are parsed
        ' and shown.
        cul.DateTimeFormat.ShortDatePattern = "dd/MM/yyyy"
        cul.DateTimeFormat.ShortTimePattern = "HH:mm:ss"

        ' Setting this culture on the UI thread is what makes the later Decimal.Parse, CDec,
        ' IsDate and Date.Parse calls in the migrations read "1234.50" as 1234.5 and read dates
        ' day first, whatever the machine's regional settings are.
        Threading.Thread.CurrentThread.CurrentCulture = cul

        ' Show, Refresh and Close run back to back, so the splash screen appears only for the
        ' moment Refresh takes to paint it.
        SplashScreen1.Show()
        'Esta linea es para poder visualizar la pantalla de presentación más tiempo
        SplashScreen1.Refresh()
        'Cerramos la ventana de pantalla de presentación
        SplashScreen1.Close()

        ' The settings tab is removed from the tab control at start-up, so it is not displayed
        ' unless something adds it back.
        tbcPrincipal.TabPages.Remove(tbpSeteos)
        'Se cargan los datos de seteos y carpetas de archivos
        If IO.File.Exists("Settings.txt") Then
            ' Settings.txt is resolved against the current working directory. When it is missing,
            ' txtCarpeta, _carpetaTrabajo and _pathDBView keep their prior values.
            Dim strOpcion() As String
            Dim strLinea As String
            For Each strLinea In IO.File.ReadAllLines("Settings.txt")
                ' Comment lines starting with # and blank or all-space lines are skipped.
                If strLinea.StartsWith("#") Or String.IsNullOrEmpty(strLinea.Trim) Then
                    Continue For
                End If
                ' Splitting on '=' keeps only the text between the first and second '='.
                ' "Origen=C:\datos" sets txtCarpeta to C:\datos, while a value containing another
                ' '=' is cut at it.
                strOpcion = strLinea.Split("="c)
                ' Keys are matched exactly and case-sensitively, with no trimming. " Origen" or
                ' "origen" is ignored like any unknown key, and a key with no '=' leaves its
                ' target unchanged.
                Select Case strOpcion(0)
                    Case "Origen"
                        If strOpcion.Length > 1 Then
                            txtCarpeta.Text = strOpcion(1)
                        End If
                    Case "Trabajo"
                        If strOpcion.Length > 1 Then
                            'Carpeta donde dejo los archivos que traigo de origen para ser migrados
                            _carpetaTrabajo = strOpcion(1)
                        End If
                    Case "DBView"
                        If strOpcion.Length > 1 Then
                            _pathDBView = strOpcion(1)
                        End If
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the migration for whichever tab is selected; other tabs do nothing. Each migration
    ''' opens its own connection and transaction and throws when the user declines to commit, so
    ''' every failure ends up in this handler.
    ''' </summary>
    Private Sub btnMigrarDatos_Click(sender As Object, e As EventArgs) Handles btnMigrarDatos.Click
        Try
            If tbcPrincipal.SelectedTab Is tbpMarcas Then
                MigrarMarcas()
            ElseIf tbcPrincipal.SelectedTab Is tbpRubros Then
                MigrarRubros()
            ElseIf tbcPrincipal.SelectedTab Is tbpProductos Then
                MigrarProductos()
            ElseIf tbcPrincipal.SelectedTab Is tbpLocalidades Then
                MigrarLocalidades()
            ElseIf tbcPrincipal.SelectedTab Is tbpClientes Then
                MigrarClientes()
            ElseIf tbcPrincipal.SelectedTab Is tbpProveedores Then
                MigrarProveedores()
            ElseIf tbcPrincipal.SelectedTab Is tbpTransportes Then
                MigrarTransportes()
            End If
        Catch ex As Exception
            ' Rollback errors are swallowed. This covers a transaction that was already committed
            ' and one that was never begun before the failure.
            Try
                myTransaction.Rollback()
            Catch
            End Try
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' The connection is closed whether the migration committed, rolled back or failed.
            ' CreateConnection builds a new one on the next run.
            If myConnection IsNot Nothing AndAlso myConnection.State = ConnectionState.Open Then
                Call myConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string both when cleared and on Cancel, so either case keeps the
    ''' current ConexionCadena. A new value takes effect when CreateConnection runs at the next
    ''' migration.
    ''' </summary>
    Private Sub cmdSql_Click(sender As Object, e As EventArgs) Handles cmdSql.Click
        Dim str = ConexionCadena
        str = InputBox("Conexion:", , str)
        If str = "" Then Exit Sub
        ConexionCadena = str
    End Sub

    ''' <summary>
    ''' Cancelling the dialog clears txtCarpeta instead of keeping the previous folder. An empty
    ''' folder then makes btnCargarInfo_Click do nothing.
    ''' </summary>
    Private Sub btnBuscarCarpeta_Click(sender As Object, e As EventArgs) Handles btnBuscarCarpeta.Click
        Try
            If Me.fbdCarpeta.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If Not String.IsNullOrEmpty(Me.fbdCarpeta.SelectedPath) Then
                    Me.txtCarpeta.Text = Me.fbdCarpeta.SelectedPath
                Else
                    Me.txtCarpeta.Text = String.Empty
                End If
            Else
                Me.txtCarpeta.Text = String.Empty
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Loads every source table into a fresh DSMigrador, binds the tables to the grids and shows
    ''' their record counts. The migrations read their rows from this dataset, so they only see what
    ''' the last load put there.
    ''' </summary>
    Private Sub btnCargarInfo_Click(sender As Object, e As EventArgs) Handles btnCargarInfo.Click
        Try
            Cursor = Cursors.WaitCursor
            ' Exit Sub here still runs Finally, so the wait cursor is reset.
            If String.IsNullOrEmpty(Me.txtCarpeta.Text) Then
                Exit Sub
            End If

            'Genera el Dataset con todos los DataTables
            'tablas temporales a partir de sus dbf
            DSMigrador = New DSMigrador

            'Crea la clase con las carpetas con los dbf origen y carpeta de trabajo.
            Dim dbfOrigen As New DBF(txtCarpeta.Text, _carpetaTrabajo, _pathDBView, pgb)
            'Copia los DBFs que necesita directamente
            dbfOrigen.CopiarArchivos()

            'Carga los datatables que voy a usar
            DSMigrador.Merge(dbfOrigen.GetMarcas)
            ' Merge adds each returned table under its own name. The grids, the counts and the
            ' migrations then look tables up by those names, so a name mismatch makes Tables
            ' return Nothing and the next access throw into the Catch.
            DSMigrador.Merge(dbfOrigen.GetRubros)
            DSMigrador.Merge(dbfOrigen.GetProductos)
            ' The stock table is merged but bound to no grid. MigrarProductos scans a table named
            ' ProductosStock for per-product stock sums.
            DSMigrador.Merge(dbfOrigen.GetStocks)
            DSMigrador.Merge(dbfOrigen.GetLocalidades)
            DSMigrador.Merge(dbfOrigen.GetClientes)
            DSMigrador.Merge(dbfOrigen.GetProveedores)
            DSMigrador.Merge(dbfOrigen.GetTransportes)

            dgvMarcas.DataSource = Me.DSMigrador.Tables("Marcas")
            dgvRubros.DataSource = Me.DSMigrador.Tables("Rubros")
            dgvProductos.DataSource = Me.DSMigrador.Tables("Productos")

            dgvLocalidades.DataSource = Me.DSMigrador.Tables("Localidades")
            dgvClientes.DataSource = Me.DSMigrador.Tables("Clientes")
            dgvProveedores.DataSource = Me.DSMigrador.Tables("Proveedores")
            dgvTransportes.DataSource = Me.DSMigrador.Tables("Transportes")


            tssRegistrosMarcas.Text = Me.DSMigrador.Tables("Marcas").Rows.Count.ToString & " Registros"
            tssRegistrosRubros.Text = Me.DSMigrador.Tables("Rubros").Rows.Count.ToString & " Registros"
            tssRegistrosProductos.Text = Me.DSMigrador.Tables("Productos").Rows.Count.ToString & " Registros"

            tssRegistrosLocalidades.Text = Me.DSMigrador.Tables("Localidades").Rows.Count.ToString & " Registros"
            tssRegistrosClientes.Text = Me.DSMigrador.Tables("Clientes").Rows.Count.ToString & " Registros"
            tssRegistrosProveedores.Text = Me.DSMigrador.Tables("Proveedores").Rows.Count.ToString & " Registros"
            tssRegistrosTransportes.Text = Me.DSMigrador.Tables("Transportes").Rows.Count.ToString & " Registros"

            ' Resets the shared bar that the DBF helper was given in its constructor.
            pgb.Value = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Each migration calls this first. It replaces myConnection with a new, unopened SqlClient
    ''' connection built from the current ConexionCadena, while myProvider is kept for creating
    ''' commands, parameters and adapters.
    ''' </summary>
    Private Sub CreateConnection()
        myProvider = DbProviderFactories.GetFactory("System.Data.SqlClient")
        myConnection = myProvider.CreateConnection
        myConnection.ConnectionString = ConexionCadena
    End Sub

    ''' <summary>
    ''' Runs a statement on the shared connection inside the current transaction, if there is one.
    ''' It opens the connection when needed and rebuilds myCommand on every call.
    ''' </summary>
    Public Sub Execute(ByVal sp As String, ByVal type As CommandType)
        Try
            If myConnection.State <> ConnectionState.Open Then
                Call myConnection.Open()
            End If
            myCommand = myProvider.CreateCommand
            myCommand.Connection = myConnection
            If myTransaction IsNot Nothing Then
                myCommand.Transaction = myTransaction
            End If
            myCommand.CommandType = type
            myCommand.CommandText = sp
            ' Each pending entry in Parametros becomes an input parameter. Its DbType is inferred
            ' by assigning the value to a throwaway parameter and reading back the type it chose;
            ' an Integer value gives DbType.Int32.
            For Each par In Parametros
                Dim tipo As DbParameter = myProvider.CreateParameter
                tipo.Value = par.Value
                LoadParameter(par.Key, ParameterDirection.Input, tipo.DbType, par.Value)
            Next
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            ' Parametros is cleared even on failure, so its entries never carry into the next
            ' statement.
            Parametros.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the parameter to whichever command myCommand holds now. It must therefore run after
    ''' Execute or GetDataTable has created that command.
    ''' </summary>
    Public Sub LoadParameter(ByVal name As String, ByVal direction As System.Data.ParameterDirection, ByVal type As System.Data.DbType, ByVal value As Object)
        Dim p As DbParameter
        p = myProvider.CreateParameter
        p.ParameterName = name
        p.Direction = direction
        p.DbType = type
        ' DBNull is sent as an empty string instead of SQL NULL.
        If value Is DBNull.Value Then
            value = ""
        End If
        p.Value = value
        myCommand.Parameters.Add(p)
    End Sub

    ''' <summary>
    ''' Runs a query on the shared connection within the current transaction and returns the first
    ''' result table. A statement with no result set leaves the DataSet empty, and Tables(0) then
    ''' throws.
    ''' </summary>
    Public Function GetDataTable(ByVal query As String) As DataTable
        Try
            If myConnection.State <> ConnectionState.Open Then
                Call myConnection.Open()
            End If
            Dim ad As DbDataAdapter
            ad = myProvider.CreateDataAdapter
            myCommand = myProvider.CreateCommand
            Dim ds As DataSet
            ds = New DataSet
            myCommand.Connection = myConnection
            If myTransaction IsNot Nothing Then
                myCommand.Transaction = myTransaction
            End If
            myCommand.CommandText = query
            ad.SelectCommand = myCommand
            ad.Fill(ds)
            GetDataTable = ds.Tables(0)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Upserts every Marcas row in one transaction. All writes are committed together at the end,
    ''' or rolled back by btnMigrarDatos_Click if the user declines or an error escapes.
    ''' </summary>
    Public Sub MigrarMarcas()
        CreateConnection()
        myConnection.Open()
        myTransaction = myConnection.BeginTransaction
        myCommand = myProvider.CreateCommand
        myCommand.Connection = myConnection
        myCommand.Transaction = myTransaction
        myCommand.CommandType = CommandType.Text

        Dim existe As Boolean
        Dim cmdNet As SqlClient.SqlCommand
        Dim reader As SqlClient.SqlDataReader
        Dim noMigradas As Integer = 0
        Dim counter As Integer = 0
        Dim migradas As Integer = 0
        Dim r As DialogResult

        Dim _key As Integer = 0
        Dim _sql As String = ""
        Dim _desc As String = ""

        pgb.Maximum = Me.DSMigrador.Tables("Marcas").Rows.Count
        pgb.Minimum = 0
        pgb.Value = 0

        For Each row As DataRow In Me.DSMigrador.Tables("Marcas").Rows
            ' Lets the form repaint the progress bar between rows during a long run.
            Application.DoEvents()
            Try
                counter += 1
                ' The counter advances before the blank-code check, so skipped rows still move the
                ' bar and it ends at Maximum.
                pgb.Value = counter
                'Se saltea las marcas sin código
                If String.IsNullOrEmpty(row("NUMERO").ToString.Trim) Then
                    Continue For
                End If

                ' The code is trimmed, cut to 15 characters and converted implicitly to Integer.
                ' "0042" becomes 42, and non-numeric text throws into the row's Catch.
                _key = Microsoft.VisualBasic.Left(row("NUMERO").ToString.Trim, 15)
                _sql = "SELECT COUNT(*) as registros from Marcas "
                _sql &= " WHERE IdMarca = " & _key.ToString

                ' The check must share myTransaction, because SqlClient rejects a command on a
                ' connection with a pending local transaction unless the command is enlisted in
                ' it.
                cmdNet = New SqlClient.SqlCommand(_sql, myConnection, myTransaction)
                reader = cmdNet.ExecuteReader
                reader.Read()
                ' The brand counts as existing only when exactly one row matches.
                existe = reader.GetValue(0) = 1
                ' The reader is closed before Execute runs, since without MARS in the connection
                ' string a connection allows only one open reader.
                reader.Close()
                reader = Nothing
                cmdNet = Nothing

                ' Apostrophes become ´ before the text is passed to the SQL builders. When the
                ' first three characters are numeric they are treated as a prefix and dropped:
                ' "001 ACME" gives "ACME", while "ACME S.A." is kept. Either way the result is at
                ' most 60 characters. A DBNull DESCRIP has no Trim and fails into the Catch.
                If IsNumeric(Microsoft.VisualBasic.Left(row("DESCRIP").Trim.Replace("'", "´"), 3)) Then
                    _desc = Microsoft.VisualBasic.Left(row("DESCRIP").Trim.Replace("'", "´").Substring(3).Trim, 60)
                Else
                    _desc = Microsoft.VisualBasic.Left(row("DESCRIP").Trim.Replace("'", "´"), 60).Trim
                End If

                ' The count decides between insert and update. Marcas_I and Marcas_U return
                ' statement text, which Execute runs as plain text.
                If Not existe Then
                    _sql = Marcas_I(_key, _desc, 0)
                Else
                    _sql = Marcas_U(_key, _desc, 0)
                End If
                Execute(_sql, CommandType.Text)
                migradas += 1
            Catch ex As Exception
                Dim objWriter As IO.StreamWriter
                objWriter = My.Computer.FileSystem.OpenTextFileWriter("Migrador_Log.txt", True)
                objWriter.WriteLine(_sql)
                objWriter.WriteLine(ex.Message)
                objWriter.Close()
                ' Primary key violations are only logged: they are not counted and do not prompt.
                ' Other errors are counted and the user chooses to continue or stop; stopping
                ' still reaches the commit prompt below.
                If Not ex.Message.Contains("Infracción de la restricción PRIMARY KEY") Then
                    noMigradas = noMigradas + 1
                    r = MessageBox.Show(ex.Message & vbCr &
                                       "---------------------------------" & vbCr &
                                       _sql & " sigue?", Me.Text,
                    MessageBoxButtons.YesNo)
                    If r = DialogResult.No Then
                        Exit For
                    End If
                End If

            End Try
        Next

        ' With no counted failures the transaction commits without asking. Otherwise the user
        ' confirms, and a No throws so that btnMigrarDatos_Click rolls back. migradas counts only
        ' rows whose write succeeded.
        r = DialogResult.Yes
        If noMigradas > 0 Then
            r = MessageBox.Show("No se migraron " & noMigradas.ToString & " Marcas. Confirma la actualizacion ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End If
        If r = DialogResult.Yes Then
            myTransaction.Commit()
            MessageBox.Show(CStr(migradas) & " Marcas fueron migradas con exito!!!!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            pgb.Value = 0
        Else
            Throw New Exception("No se grabaron los registros")
        End If
    End Sub

    ''' <summary>
    ''' Follows the same single-transaction flow as MigrarMarcas, but each row can write both a
    ''' rubro and a subrubro.
    ''' </summary>
    Public Sub MigrarRubros()
        CreateConnection()
        myConnection.Open()
        myTransaction = myConnection.BeginTransaction
        myCommand = myProvider.CreateCommand
        myCommand.Connection = myConnection
        myCommand.Transaction = myTransaction
        myCommand.CommandType = CommandType.Text

        Dim noMigrados As Integer = 0
        Dim counter As Integer = 0
        Dim migrados As Integer = 0
        Dim r As DialogResult

        Dim _key As Integer = 0
        Dim _rubro As Integer = 0
        Dim _sql As String = ""
        Dim _desc As String = ""

        pgb.Maximum = Me.DSMigrador.Tables("Rubros").Rows.Count
        pgb.Minimum = 0
        pgb.Value = 0

        For Each row As DataRow In Me.DSMigrador.Tables("Rubros").Rows
            Application.DoEvents()
            Try
                counter += 1
                pgb.Value = counter
                'Se saltean los rubros sin número
                If String.IsNullOrEmpty(row("NUMERO").ToString.Trim) Then
                    Continue For
                End If

                'NUMERO es rubro.subrubro (12.05): el subrubro es NUMERO * 100 y el rubro su parte entera
                _key = Convert.ToInt32(CDec(row("NUMERO")) * 100)
                ' The key relies on CDec reading "12.05" with the decimal point set in
                ' Migrador_Load. 12.05 × 100 gives 1205, and 1205 \ 100 gives rubro 12.
                _rubro = _key \ 100

                If IsNumeric(Microsoft.VisualBasic.Left(row("DESCRIP").Trim.Replace("'", "´"), 3)) Then
                    _desc = Microsoft.VisualBasic.Left(row("DESCRIP").Trim.Replace("'", "´").Substring(3).Trim, 60)
                Else
                    _desc = Microsoft.VisualBasic.Left(row("DESCRIP").Trim.Replace("'", "´"), 60).Trim
                End If

                'Un NUMERO entero (12.00) es también el rubro
                If _key Mod 100 = 0 Then
                    ' Only whole numbers, where for example 1200 Mod 100 = 0, upsert the rubro
                    ' itself. The parameterised lookup runs inside the open transaction, so it
                    ' also sees rubros written earlier in this run.
                    If ConsultaSQL("SELECT * FROM Rubros WHERE IdRubro = @IdRubro", "@IdRubro", _rubro).Rows.Count = 0 Then
                        _sql = Rubros_I(_rubro, _desc)
                    Else
                        _sql = Rubros_U(_rubro, _desc)
                    End If
                    Execute(_sql, CommandType.Text)
                End If

                ' The subrubro is upserted for every row, whole numbers included. A NUMERO of 12
                ' yields rubro 12 and subrubro 1200, with rubro 12 as its parent.
                If GetIdSubRubro(_key) Is Nothing Then
                    _sql = SubRubros_I(_key, _rubro, _desc)
                Else
                    _sql = SubRubros_U(_key, _rubro, _desc)
                End If
                Execute(_sql, CommandType.Text)
                ' migrados counts source rows, not rubros plus subrubros.
                migrados += 1
            Catch ex As Exception
                Dim objWriter As IO.StreamWriter
                objWriter = My.Computer.FileSystem.OpenTextFileWriter("Migrador_Log.txt", True)
                objWriter.WriteLine(_sql)
                objWriter.WriteLine(ex.Message)
                objWriter.Close()
                ' As in MigrarMarcas, primary key violations are only logged. Other errors are
                ' counted and may stop the loop.
                If Not ex.Message.Contains("Infracción de la restricción PRIMARY KEY") Then
                    noMigrados = noMigrados + 1
                    r = MessageBox.Show(ex.Message & vbCr &
                                       "---------------------------------" & vbCr &
                                       _sql & " sigue?", Me.Text,
                    MessageBoxButtons.YesNo)
                    If r = DialogResult.No Then
                        Exit For
                    End If
                End If

            End Try
        Next

        ' Commits or throws under the same rule as MigrarMarcas.
        r = DialogResult.Yes
        If noMigrados > 0 Then
            r = MessageBox.Show("No se migraron " & noMigrados.ToString & " Rubros. Confirma la actualizacion ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End If
        If r = DialogResult.Yes Then
            myTransaction.Commit()
            MessageBox.Show(CStr(migrados) & " Rubros fueron migrados con exito!!!!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            pgb.Value = 0
        Else
            Throw New Exception("No se grabaron los registros")
        End If
    End Sub

    'Consulta de SIGA con un parámetro, sobre la conexión abierta y dentro de la transacción en curso.
    Private Function ConsultaSQL(ByVal sql As String, ByVal parametro As String, ByVal valor As Object) As DataTable
        ' Enlisting myTransaction is required, because SqlClient refuses unenlisted commands on a
        ' connection with a pending local transaction. It also lets lookups see rows written
        ' earlier in this run that are not yet committed.
        Dim cmdNet As New SqlClient.SqlCommand(sql, myConnection, myTransaction)
        Dim dt As New DataTable
        ' AddWithValue infers the SQL type from the .NET type of valor, so a String is sent as
        ' text and an Integer as an int.
        cmdNet.Parameters.AddWithValue(parametro, valor)
        ' Load reads every row, and Using closes the reader before the next command runs. Without
        ' MARS, the connection can hold only one open reader.
        Using reader As SqlClient.SqlDataReader = cmdNet.ExecuteReader
            dt.Load(reader)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Returns the first Marcas row whose IdMarca matches grupo, or Nothing if none does. grupo is
    ''' sent as a string parameter.
    ''' </summary>
    Public Function GetMarca(ByVal grupo As String) As DataRow
        Dim dt As DataTable = ConsultaSQL("SELECT * FROM Marcas WHERE IdMarca = @IdMarca", "@IdMarca", grupo)
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Looks a subrubro up by its scaled key (NUMERO or SUBRUBRO times 100) and returns its IdRubro
    ''' and IdSubRubro, or Nothing when it is absent. MigrarRubros uses it to choose insert or
    ''' update, and MigrarProductos uses it to resolve both ids.
    ''' </summary>
    Public Function GetIdSubRubro(ByVal idSubRubro As Integer) As DataRow
        Dim dt As DataTable = ConsultaSQL("SELECT IdRubro, IdSubRubro FROM SubRubros WHERE IdSubRubro = @IdSubRubro", "@IdSubRubro", idSubRubro)
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Maps a source supplier code to IdProveedor, returning 0 when none matches, and callers treat
    ''' 0 as not found. With several matches, the first row returned wins.
    ''' </summary>
    Public Function GetIdProveedor(ByVal idProveedorNativo As String) As Long
        Dim dt As DataTable = ConsultaSQL("SELECT IdProveedor FROM Proveedores WHERE IdProveedorNativo = @IdProveedorNativo", "@IdProveedorNativo", idProveedorNativo)
        If dt.Rows.Count = 0 Then Return 0
        Return CLng(dt.Rows(0)("IdProveedor"))
    End Function

    ''' <summary>
    ''' MAX over an empty table yields NULL, which ExecuteScalar returns as DBNull, so the result is
    ''' 0 when there are no suppliers.
    ''' </summary>
    Public Function GetUltimoIdProveedor() As Long
        Dim cmdNet As New SqlClient.SqlCommand("SELECT MAX(IdProveedor) FROM Proveedores", myConnection, myTransaction)
        Dim ultimo As Object = cmdNet.ExecuteScalar
        If IsDBNull(ultimo) Then Return 0
        Return CLng(ultimo)
    End Function

End Class
