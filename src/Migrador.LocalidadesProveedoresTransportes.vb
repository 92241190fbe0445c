Imports System.Data.Common
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Math
Imports System.Data.SqlClient

Partial Public Class Migrador
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each row of the Localidades table into the database table of the same name, all
    ''' inside one transaction, and inserts only codes that are not there yet. At the end the
    ''' transaction is committed when no row failed or when the user accepts the failures. Otherwise
    ''' an exception is thrown and the transaction stays uncommitted.
    ''' </summary>
    Sub MigrarLocalidades()
        CreateConnection()
        myConnection.Open()
        ' Every call opens a new connection and a new transaction. Each SqlCommand below is
        ' created with myTransaction, because SqlClient will not run a command on a connection
        ' with a pending local transaction unless the command is enlisted in it.
        myTransaction = myConnection.BeginTransaction()

        ' myCommand gets the connection and transaction here, but the existence checks below build
        ' their own SqlCommand.
        myCommand = myProvider.CreateCommand
        myCommand.Connection = myConnection
        myCommand.Transaction = myTransaction
        myCommand.CommandType = CommandType.Text

        ' ContRegistros counts every row, skipped ones too, and only drives the progress bar.
        ' ContMigrados counts inserted localities. ContErrores counts failures other than
        ' duplicate keys.
        Dim ContErrores As Integer = 0
        Dim ContRegistros As Integer = 0
        Dim ContMigrados As Integer = 0

        Dim SQL As String = ""
        Dim myReader As SqlDataReader
        Dim myCommand2 As SqlCommand
        Dim Existe As Boolean

        Dim IdLocalidad As Integer = 0
        Dim IdProvincia As String = ""

        pgb.Maximum = DSMigrador.Tables("Localidades").Rows.Count
        pgb.Minimum = 0
        pgb.Value = 0

        For Each dr As DataRow In DSMigrador.Tables("Localidades").Rows
            Application.DoEvents()
            Try
                ContRegistros += 1
                ' ContRegistros grows once per row and Maximum equals the row count, so Value
                ' never goes past Maximum.
                Me.pgb.Value = ContRegistros

                ' A row with no postal code is skipped after it has been counted for the progress
                ' bar.
                If String.IsNullOrEmpty(dr("COPOSTAL").ToString.Trim) Then Continue For

                ' The first 15 characters of COPOSTAL are converted implicitly to Integer. A
                ' non-numeric or too large code throws here, and the Catch logs the row.
                IdLocalidad = Microsoft.VisualBasic.Left(dr("COPOSTAL").ToString.Trim, 15)

                SQL = "SELECT COUNT(*) as registros from Localidades "
                SQL &= " WHERE IdLocalidad = " & IdLocalidad & ""
                myCommand2 = New SqlCommand(SQL, myConnection, myTransaction)
                myReader = myCommand2.ExecuteReader()
                myReader.Read()
                ' Existe is true only when exactly one row has this id.
                Existe = (myReader.GetValue(0) = 1)
                myReader.Close()
                myReader = Nothing
                myCommand2 = Nothing

                ' Province names must match exactly after trimming, including case. Any unmatched
                ' name, an empty one too, gets "TF".
                Select Case dr("PROVINCIA").ToString.Trim
                    Case "BUENOS AIRES" : IdProvincia = "BS"
                    Case "CATAMARCA" : IdProvincia = "CA"
                    Case "CORDOBA" : IdProvincia = "CB"
                    Case "CAPITAL FEDERAL" : IdProvincia = "CF"
                    Case "CHACO" : IdProvincia = "CH"
                    Case "CORRIENTES" : IdProvincia = "CR"
                    Case "CHUBUT" : IdProvincia = "CU"
                    Case "ENTRE RIOS" : IdProvincia = "ER"
                    Case "FORMOSA" : IdProvincia = "FO"
                    Case "JUJUY" : IdProvincia = "JU"
                    Case "LA PAMPA" : IdProvincia = "LP"
                    Case "LA RIOJA" : IdProvincia = "LR"
                    Case "MISIONES" : IdProvincia = "MI"
                    Case "MENDOZA" : IdProvincia = "MZ"
                    Case "NEUQUEN" : IdProvincia = "NE"
                    Case "RIO NEGRO" : IdProvincia = "RN"
                    Case "SALTA" : IdProvincia = "SA"
                    Case "SANTA CRUZ" : IdProvincia = "SC"
                    Case "SANTIAGO DEL ESTERO" : IdProvincia = "SE"
                    Case "SANTA FE" : IdProvincia = "SF"
                    Case "SAN JUAN" : IdProvincia = "SJ"
                    Case "SAN LUIS" : IdProvincia = "SL"
                    Case "TUCUMAN" : IdProvincia = "TC"
                    Case "TIERRA DEL FUEGO" : IdProvincia = "TF"
                    Case Else : IdProvincia = "TF"
                End Select

                ' Only missing localities get an insert statement, and names of existing ones are
                ' never updated.
                If Not Existe Then
                    SQL = Module1.Localidades_I(IdLocalidad, IdProvincia, Microsoft.VisualBasic.Left(dr("LOCALIDAD").Trim.Replace("'", "´"), 60))
                End If

                ' When the locality already exists, SQL still holds the count query, so Execute
                ' runs that query again and ContMigrados is not raised.
                Execute(SQL, CommandType.Text)
                If Not Existe Then ContMigrados += 1

            Catch Ex As Exception

                ' Every failing row appends its statement and error message to Migrador_Log.txt in
                ' the current directory, including duplicate-key errors.
                Dim objWriter As StreamWriter
                objWriter = My.Computer.FileSystem.OpenTextFileWriter("Migrador_Log.txt", True)
                objWriter.WriteLine(SQL)
                objWriter.WriteLine(Ex.Message)
                objWriter.Close()

                ' Duplicate-key errors are recognised by the Spanish SQL Server message text and
                ' are neither counted nor shown. Any other error asks whether to go on. Answering
                ' No leaves the loop, and the work done so far is still inside the transaction.
                If Not Ex.Message.Contains("Infracción de la restricción PRIMARY KEY") Then
                    ContErrores += 1
                    If MessageBox.Show(Ex.Message & vbCr & "---------------------------------" & vbCr & SQL & " sigue?", Me.Text, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Exit For
                End If

            Finally

            End Try

        Next

        Dim resp As DialogResult = DialogResult.Yes
        If ContErrores > 0 Then resp = MessageBox.Show("No se migraron " & ContErrores.ToString & " Localidades. Confirma la actualizacion ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        ' Nothing is saved unless this Commit runs.
        If resp = DialogResult.Yes Then
            myTransaction.Commit()

            MessageBox.Show(String.Concat(ContMigrados.ToString, " Localidades fueron migradas con exito!!!!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

            pgb.Value = 0
        Else
            ' On this path the caller receives the exception while the transaction is still
            ' uncommitted.
            Throw New Exception("No se grabaron los registros")
        End If


    End Sub
    ''' <summary>
    ''' Migrates supplier rows into Proveedores inside one transaction, after making sure supplier
    ''' category 1 and purchase item 1 exist. Suppliers are matched by their trimmed CODIGO, stored
    ''' as IdProveedorNativo, so running again updates existing suppliers instead of adding them
    ''' twice.
    ''' </summary>
    Sub MigrarProveedores()

        CreateConnection()
        myConnection.Open()
        myTransaction = myConnection.BeginTransaction()

        myCommand = myProvider.CreateCommand
        myCommand.Connection = myConnection
        myCommand.Transaction = myTransaction
        myCommand.CommandType = CommandType.Text

        Dim ContErrores As Integer = 0
        Dim ContRegistros As Integer = 0
        Dim ContMigrados As Integer = 0

        Dim SQL As String = ""
        Dim myReader As SqlDataReader
        Dim myCommand2 As SqlCommand
        Dim Existe As Boolean

        Dim IdProveedor As Int64 = 0

        Dim Cuit As String

        Dim IdCondicionIva As Integer
        Dim IdCondicionGanancias As Integer

        pgb.Maximum = DSMigrador.Tables("Proveedores").Rows.Count
        pgb.Minimum = 0
        pgb.Value = 0

        'CONTROLAR CATEGORIAS DE PROVEEDORES
        SQL = "SELECT COUNT(*) as registros from CategoriasProveedores "
        SQL &= " WHERE IdCategoria = 1 "
        myCommand2 = New SqlCommand(SQL, myConnection, myTransaction)
        myReader = myCommand2.ExecuteReader()
        myReader.Read()
        Existe = (myReader.GetValue(0) = 1)
        myReader.Close()
        myReader = Nothing
        myCommand2 = Nothing
        ' Every supplier written below references category 1 and item 1, so both are created
        ' before the loop when they are missing.
        If Not Existe Then
            SQL = Module1.CategoriasProveedores_I(1, "General")
            Execute(SQL, CommandType.Text)
        End If
        SQL = "SELECT COUNT(*) as registros from RubrosCompras "
        SQL &= " WHERE IdRubro = 1 "
        myCommand2 = New SqlCommand(SQL, myConnection, myTransaction)
        myReader = myCommand2.ExecuteReader()
        myReader.Read()
        Existe = (myReader.GetValue(0) = 1)
        myReader.Close()
        myReader = Nothing
        myCommand2 = Nothing
        If Not Existe Then
            SQL = Module1.RubrosCompras_I(1, "Mercadería")
            Execute(SQL, CommandType.Text)
        End If

        For Each dr As DataRow In DSMigrador.Tables("Proveedores").Rows
            Application.DoEvents()
            Try
                ContRegistros += 1
                Me.pgb.Value = ContRegistros

                ' Rows without CODIGO are skipped, since they have no key to match on a later run.
                If String.IsNullOrEmpty(dr("CODIGO").ToString.Trim) Then Continue For

                ' An empty or zero postal code is written back into the row as 2000. The
                ' Integer.Parse calls in the insert and update then read the default locality.
                If String.IsNullOrEmpty(dr("CODPOS").ToString.Trim) Then
                    dr("CODPOS") = 2000
                Else
                    ' Comparing the text with 0 converts it to a number. Non-numeric text throws
                    ' here, and the Catch logs the row.
                    If dr("CODPOS").ToString = 0 Then
                        dr("CODPOS") = 2000
                    Else

                        SQL = "SELECT COUNT(*) as registros from Localidades "
                        SQL &= " WHERE IdLocalidad = @IdLocalidad"
                        myCommand2 = New SqlCommand(SQL, myConnection, myTransaction)
                        ' These lookups pass the value as a parameter instead of joining it into
                        ' the SQL text.
                        myCommand2.Parameters.AddWithValue("@IdLocalidad", dr("CODPOS").ToString)
                        myReader = myCommand2.ExecuteReader()
                        myReader.Read()
                        Existe = (myReader.GetValue(0) = 1)
                        myReader.Close()
                        myReader = Nothing
                        myCommand2 = Nothing
                        ' A missing locality is created with the postal code as its id, province
                        ' "SF" and a placeholder name, so the supplier statement finds it.
                        If Not Existe Then
                            SQL = Module1.Localidades_I(dr("CODPOS").ToString, "SF", "A Definir")
                            Execute(SQL, CommandType.Text)
                        End If
                    End If

                End If

                'CARGAR REGISTROS EN PROVEDORES
                SQL = "SELECT COUNT(*) as registros from Proveedores "
                SQL &= " WHERE IdProveedorNativo = @IdProveedorNativo"
                myCommand2 = New SqlCommand(SQL, myConnection, myTransaction)
                myCommand2.Parameters.AddWithValue("@IdProveedorNativo", dr("CODIGO").ToString.Trim)
                myReader = myCommand2.ExecuteReader()
                myReader.Read()
                Existe = (myReader.GetValue(0) = 1)
                myReader.Close()
                myReader = Nothing
                myCommand2 = Nothing

                ' The same letters give the same codes as for clients, except that "N" gives 3
                ' here. Any other letter gives 0.
                Select Case dr("TIPOIVA").ToString
                    Case "I" : IdCondicionIva = 2 ' RESPONSABLE INSCRIPTO
                    Case "C" : IdCondicionIva = 1 ' CONSUMIDOR FINAL
                    Case "N" : IdCondicionIva = 3 ' RESPONSABLE NO INSCRIPTO
                    Case "M" : IdCondicionIva = 6 ' MONOTRIBUTOS
                    Case "E" : IdCondicionIva = 4 ' EXENTOS
                    Case Else : IdCondicionIva = 0
                End Select

                ' The last character of IVA is dropped before the dashes are removed. Max keeps
                ' the length at zero for an empty value. Example: "20-11111111-2" becomes
                ' "20-11111111-" and then "2011111111", which has ten digits, so Cuit is cleared.
                ' An eleven-digit result is kept only when EsCuitValido accepts it.
                Cuit = "" : Cuit = Microsoft.VisualBasic.Mid(dr("IVA").ToString, 1, Max(0, Len(dr("IVA").ToString) - 1)) : Cuit = Cuit.Trim.Replace("-", "")
                If Cuit.Length = 11 Then
                    If Not EsCuitValido(Cuit) Then Cuit = ""
                Else
                    Cuit = ""
                End If


                IdCondicionGanancias = 0
                ' Val reads the leading number of CONDICION: "1" maps to 1, "2" maps to 3, and
                ' anything else, empty included, maps to 0.
                If Val(dr("CONDICION").ToString) = 1 Then
                    IdCondicionGanancias = 1 ' INS
                ElseIf Val(dr("CONDICION").ToString) = 2 Then
                    IdCondicionGanancias = 3 ' NO INSC
                Else
                    IdCondicionGanancias = 0 ' NO ALCANCADO
                End If

                If Not Existe Then
                    ' A new supplier gets GetUltimoIdProveedor plus one for both of the first two
                    ' arguments. The trimmed CODIGO goes last, so the next run finds this row by
                    ' IdProveedorNativo.
                    IdProveedor = GetUltimoIdProveedor() + 1
                    SQL = Module1.Proveedores_I(IdProveedor, IdProveedor, "", 0, Microsoft.VisualBasic.Left(dr("NOMBRE").Trim.Replace("'", "´"), 100), Microsoft.VisualBasic.Left(dr("DIRECCION").ToString, 100), _
                                                Integer.Parse(dr("CODPOS").ToString), Cuit, Microsoft.VisualBasic.Left(dr("TELEFONO").ToString, 100), Microsoft.VisualBasic.Left(dr("CELULAR").ToString, 100), _
                                                IdCondicionIva, "", Microsoft.VisualBasic.Left(dr("EMAIL").ToString, 50), Microsoft.VisualBasic.Left(dr("FAX").ToString, 50), _
                                                1, 1, 4, True, False, 0, "", Decimal.Zero, IdCondicionGanancias, False, Date.Today, Date.Today, Date.Today, False, 0, False, 0, 0, Nothing, dr("CODIGO").ToString.Trim)

                Else
                    ' An existing supplier's id is looked up with the same trimmed CODIGO used by
                    ' the existence check.
                    IdProveedor = GetIdProveedor(dr("CODIGO").ToString.Trim)
                    SQL = Module1.Proveedores_U(IdProveedor, "", 0, Microsoft.VisualBasic.Left(dr("NOMBRE").Trim.Replace("'", "´"), 100), Microsoft.VisualBasic.Left(dr("DIRECCION").ToString, 100), _
                                                Integer.Parse(dr("CODPOS").ToString), Cuit, Microsoft.VisualBasic.Left(dr("TELEFONO").ToString, 100), Microsoft.VisualBasic.Left(dr("CELULAR").ToString, 100), _
                                               IdCondicionIva, "", Microsoft.VisualBasic.Left(dr("EMAIL").ToString, 50), Microsoft.VisualBasic.Left(dr("FAX").ToString, 50), _
                                               1, 1, 4, True, False, 0, "", Decimal.Zero, IdCondicionGanancias, False)

                End If

                Execute(SQL, CommandType.Text)
                ' Both inserts and updates count as migrated here, unlike in MigrarLocalidades.
                ContMigrados += 1

            Catch Ex As Exception

                Dim objWriter As StreamWriter
                objWriter = My.Computer.FileSystem.OpenTextFileWriter("Migrador_Log.txt", True)
                objWriter.WriteLine(SQL)
                objWriter.WriteLine(Ex.Message)
                objWriter.Close()

                ' Only errors other than duplicate keys are counted and prompt the user, as in
                ' MigrarLocalidades.
                If Not Ex.Message.Contains("Infracción de la restricción PRIMARY KEY") Then
                    ContErrores += 1
                    If MessageBox.Show(Ex.Message & vbCr & "---------------------------------" & vbCr & SQL & " sigue?", Me.Text, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Exit For
                End If
            Finally

            End Try
        Next

        Dim resp As DialogResult = DialogResult.Yes
        If ContErrores > 0 Then resp = MessageBox.Show("No se migraron " & ContErrores.ToString & " Proveedores. Confirma la actualización ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If resp = DialogResult.Yes Then
            ' Suppliers are saved only when this Commit runs.
            myTransaction.Commit()

            MessageBox.Show(String.Concat(ContMigrados.ToString, " Proveedores fueron migrados con exito!!!!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

            pgb.Value = 0
        Else
            ' The transaction is left uncommitted when the exception reaches the caller.
            Throw New Exception("No se grabaron los registros")
        End If

    End Sub
    ''' <summary>
    ''' Migrates carrier rows into Transportistas inside one transaction. Ids come from row order,
    ''' not from any code in the source, so running again with the same row order updates the same
    ''' ids.
    ''' </summary>
    Sub MigrarTransportes()

        CreateConnection()
        myConnection.Open()
        myTransaction = myConnection.BeginTransaction()

        myCommand = myProvider.CreateCommand
        myCommand.Connection = myConnection
        myCommand.Transaction = myTransaction
        myCommand.CommandType = CommandType.Text


        Dim ContErrores As Integer = 0
        Dim ContRegistros As Integer = 0
        Dim ContMigrados As Integer = 0

        Dim SQL As String = ""
        Dim myReader As SqlDataReader
        Dim myCommand2 As SqlCommand
        Dim Existe As Boolean

        ' Ids are counted up from 360. There is no CODIGO check here, so every row is written,
        ' even one without a code.
        Dim IdTransportista As Integer = 360
        Dim IdCondicionIva As Integer

        pgb.Maximum = DSMigrador.Tables("Transportes").Rows.Count
        pgb.Minimum = 0
        pgb.Value = 0

        For Each dr As DataRow In DSMigrador.Tables("Transportes").Rows
            Application.DoEvents()
            Try
                ContRegistros += 1
                Me.pgb.Value = ContRegistros

                ' An empty or zero CODPOS is replaced by 2000 in the row itself, so the
                ' Integer.Parse in the insert or update reads the default locality.
                If String.IsNullOrEmpty(dr("CODPOS").ToString.Trim) Then
                    dr("CODPOS") = 2000
                Else
                    ' Non-numeric text throws on this comparison before an id is taken, so the
                    ' next row gets the id this one would have used.
                    If dr("CODPOS").ToString = 0 Then
                        dr("CODPOS") = 2000
                    Else

                        SQL = "SELECT COUNT(*) as registros FROM Localidades"
                        SQL &= " WHERE IdLocalidad = @IdLocalidad"
                        myCommand2 = New SqlCommand(SQL, myConnection, myTransaction)
                        myCommand2.Parameters.AddWithValue("@IdLocalidad", dr("CODPOS").ToString)
                        myReader = myCommand2.ExecuteReader()
                        myReader.Read()
                        Existe = (myReader.GetValue(0) = 1)
                        myReader.Close()
                        myReader = Nothing
                        myCommand2 = Nothing
                        If Not Existe Then
                            SQL = Module1.Localidades_I(dr("CODPOS").ToString, "SF", "A Definir")
                            Execute(SQL, CommandType.Text)
                        End If

                    End If
                End If

                ' The id is raised before use, so the first row that gets here receives 361, the
                ' second 362, and so on.
                IdTransportista += 1

                SQL = "SELECT COUNT(*) as registros FROM Transportistas"
                SQL &= " WHERE IdTransportista = " & IdTransportista.ToString
                myCommand2 = New SqlCommand(SQL, myConnection, myTransaction)
                myReader = myCommand2.ExecuteReader()
                myReader.Read()
                ' This check decides between Transportistas_U and Transportistas_I below.
                Existe = (myReader.GetValue(0) = 1)
                myReader.Close()
                myReader = Nothing
                myCommand2 = Nothing

                Select Case dr("TIPOIVA").ToString
                    Case "I" : IdCondicionIva = 2 ' RESPONSABLE INSCRIPTO
                    Case "C" : IdCondicionIva = 1 ' CONSUMIDOR FINAL
                    Case "N" : IdCondicionIva = 3 ' RESPONSABLE NO INSCRIPTO
                    Case "M" : IdCondicionIva = 6 ' MONOTRIBUTOS
                    Case "E" : IdCondicionIva = 4 ' EXENTOS
                    Case Else : IdCondicionIva = 0
                End Select

                If Not Existe Then
                  ' CUITRANSPO is trimmed and loses only its dashes. NOMBRE, DIRECCION and
                  ' TELEFONO are passed without the length cuts or apostrophe replacement used for
                  ' suppliers.
                  SQL = Module1.Transportistas_I(IdTransportista, dr("NOMBRE").ToString, dr("DIRECCION").ToString, Integer.Parse(dr("CODPOS").ToString), dr("CUITRANSPO").ToString.Trim.Replace("-", ""), dr("TELEFONO").ToString, IdCondicionIva, "")

                Else
                    SQL = Module1.Transportistas_U(IdTransportista, dr("NOMBRE").ToString, dr("DIRECCION").ToString, Integer.Parse(dr("CODPOS").ToString), dr("CUITRANSPO").ToString.Trim.Replace("-", ""), dr("TELEFONO").ToString, IdCondicionIva, "")
                End If
                Execute(SQL, CommandType.Text)
                ' Both inserts and updates count as migrated.
                ContMigrados += 1

            Catch Ex As Exception

                Dim objWriter As StreamWriter
                objWriter = My.Computer.FileSystem.OpenTextFileWriter("Migrador_Log.txt", True)
                objWriter.WriteLine(SQL)
                objWriter.WriteLine(Ex.Message)
                objWriter.Close()

                ' Duplicate-key errors are logged but neither counted nor shown. Other errors let
                ' the user stop the loop.
                If Not Ex.Message.Contains("Infracción de la restricción PRIMARY KEY") Then
                    ContErrores += 1
                    If MessageBox.Show(Ex.Message & vbCr & "---------------------------------" & vbCr & SQL & " sigue?", Me.Text, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Exit For
                End If

            Finally

            End Try

        Next

        Dim resp As DialogResult = DialogResult.Yes
        If ContErrores > 0 Then resp = MessageBox.Show("No se migraron " & ContErrores.ToString & " Transportes. Confirma la actualizacion ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If resp = DialogResult.Yes Then
            ' Carriers are saved only when this Commit runs.
            myTransaction.Commit()

            MessageBox.Show(String.Concat(ContMigrados.ToString, " Transportes fueron migrados con exito!!!!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            pgb.Value = 0
        Else
            ' The transaction is left uncommitted when this exception reaches the caller.
            Throw New Exception("No se grabaron los registros")
        End If

    End Sub


End Class
