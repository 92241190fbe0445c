Imports System.Data.Common
Imports System.Data.SqlClient


Partial Public Class Migrador
    Inherits System.Windows.Forms.Form

#Region "Migrar Clientes"
    Public Sub MigrarClientes()
        Dim Ok As Boolean
        Dim mCommand As SqlCommand
        Dim mCuit As String 'e1

        'Siempre debemos crear una nueva conexión
        CreateConnection()
        myConnection.Open()

        ' Instanciamos la transacción a partir de la conexión a la BDD.
        myTransaction = myConnection.BeginTransaction

        ' Instanciamos un comando a partir del proveedor y le asignamos propiedades
        ' que controlan la transacción
        myCommand = myProvider.CreateCommand
        myCommand.Connection = myConnection
        myCommand.Transaction = myTransaction
        myCommand.CommandType = System.Data.CommandType.Text

        Dim ContadorRegistrosNoMigrados As Integer
        Dim ContadorRegistrosMigrado As Integer
        Dim mContador As Integer
        ContadorRegistrosNoMigrados = 0
        mContador = 0
        ContadorRegistrosMigrado = 0
        Dim mSql As String
        Dim mIdCliente As Long
        Dim mTipoIva As Integer
        Dim mCodPos As Integer
        Dim reader As SqlDataReader

        mSql = ""
        mIdCliente = 1
        mTipoIva = 0
        mCodPos = 0
        mCuit = ""

        pgb.Maximum = DSMigrador.Tables("Clientes").Rows.Count
        pgb.Minimum = 0
        pgb.Value = 0

        '==================================
        'Preparación 0002 - Categoría 1
        '==================================
        mSql = "SELECT COUNT(*) as registros from Categorias "
        mSql &= " WHERE IdCategoria = 1 "
        ' Every command must carry myTransaction. SqlClient refuses to run a command on a
        ' connection with a pending local transaction unless the command is enlisted in it.
        mCommand = New SqlCommand(mSql, myConnection, myTransaction)
        reader = mCommand.ExecuteReader()
        reader.Read()
        ' Ok is true only when exactly one matching row exists.
        Ok = (reader.GetValue(0) = 1)
        reader.Close()
        reader = Nothing
        mCommand = Nothing
        If Not Ok Then
            mSql = Categorias_I(1, "General", 0, 0, "")
            Execute(mSql, Data.CommandType.Text)
        End If

        '==================================
        'Preparación 0003 - Empleado
        '==================================
        mSql = "SELECT COUNT(*) as registros from Empleados "
        ' Every client row below references employee COD/1 and category "General", so both must
        ' exist before the first client is written.
        mSql &= " WHERE TipoDocEmpleado = 'COD' AND NroDocEmpleado = '1' "
        mCommand = New SqlCommand(mSql, myConnection, myTransaction)
        reader = mCommand.ExecuteReader()
        reader.Read()
        Ok = (reader.GetValue(0) = 1)
        reader.Close()
        reader = Nothing
        mCommand = Nothing
        If Not Ok Then
            mSql = Empleados_I("COD", "1", "Empresa", "", "", True, False, "")
            Execute(mSql, Data.CommandType.Text)
        End If

        For Each Row As DataRow In DSMigrador.Tables("Clientes").Rows
            ' Lets the form repaint the progress bar during the long loop.
            Application.DoEvents()
            Dim email As String
            Dim celular As String
            Dim nombre As String
            Dim nombrefant As String
            Dim direccion As String
            Dim TipoDoc As String
            Dim NroDoc As Long
            Dim telefono As String
            Try

                mContador += 1
                ' mContador increases once per row and Maximum equals the row count, so Value
                ' never exceeds Maximum.
                pgb.Value = mContador

                '==================================
                'Preparación 0010 - Cliente
                '==================================
                'Debe cargar desde la Tabla Clientes del DSMigrador
                'Esto se lee desde un DTS-SQLBD y se migra a Nativo

                'CampoNativo______________________________NOMBRE CAMPO NOTEBOOK            
                'Nombre                                  : "NOMBRE"              (OK)
                'Direccion increíble, sólo poner Calles y Nro   : "DIRECCION"     (OK)
                'Telefono                                : "TELEFONO"            (OK)
                'NombreFantasia                          : "NOMBREFANT"          (OK)
                'Celular                                 : "CELULAR"             (OK)
                'Email                                   : "EMAIL"
                'CodPostal                               : "CODPOS"              (OK) Cod Postal Número 
                'TipoIVA                                 : "TIPOIVA"             (OK) tipos de IVA
                'NumeroDocumento                         : "IVA"                 (OK) da 11111111  o 20-11111111-2
                'vamos a usar el 'NumeroDocumento' y si trae un número formateado, evaluar 11 digitos
                '(si el número formateado no tiene 11 digitos asumir como DNI) ej: 20-11111111-2 (11 digitos)
                'Si posee un número, asumir que es un 'D.N.I' o Pasaporte.
                'Si tiene 11 números, puede ser CUIL o CUIT
                ' Los demás campos usando los valores por Default

                If String.IsNullOrEmpty(Row("CODIGO").ToString.Trim) Then
                    ' Rows with an empty CODIGO are skipped. They have already been counted in
                    ' mContador, which only drives the progress bar.
                    Continue For
                End If

                '==================================
                'Preparación 0009 - Localidades
                '==================================
                If String.IsNullOrEmpty(Row("CODPOS").ToString.Trim) Then
                    'Poner Código de Localidad por Defecto
                    mCodPos = 2000
                Else
                    'Verificar que la localidad exista y sino crearla
                    'El código de Pcia se fija en 2000 - "Sta.Fe"
                    If Not IsNumeric(Row("CODPOS").Trim.Replace(".", "")) Then
                        'Poner Código de Localidad por Defecto
                        mCodPos = 2000
                    Else
                        ' A postal code of zero also falls back to the default locality 2000.
                        If Row("CODPOS").ToString = 0 Then
                            'Poner Código de Localidad por Defecto
                            mCodPos = 2000
                        Else
                            ' Dots are removed, so "2.000" parses as 2000. A value too large for
                            ' Integer throws here, and the row is logged by the Catch.
                            mCodPos = Integer.Parse(Row("CODPOS").Trim.Replace(".", ""))
                            '==================================
                            'Preparación 0009 - Localidad
                            '==================================
                            mSql = "SELECT COUNT(*) as registros from Localidades "
                            mSql &= " WHERE IdLocalidad = " & mCodPos
                            mCommand = New SqlCommand(mSql, myConnection, myTransaction)
                            reader = mCommand.ExecuteReader()
                            reader.Read()
                            Ok = (reader.GetValue(0) = 1)
                            reader.Close()
                            reader = Nothing
                            mCommand = Nothing
                            If Not Ok Then
                                ' A missing locality is created with the postal code as its id and
                                ' a placeholder name, so the client insert finds it.
                                mSql = Localidades_I(mCodPos, "SF", "A Definir")
                                Execute(mSql, Data.CommandType.Text)
                            End If
                        End If
                    End If
                End If

                ' mIdCliente starts at 1 and is incremented before use, so the first migrated
                ' client gets IdCliente 2. Ids follow the position of non-skipped rows, not
                ' CODIGO. Rerunning with the same row order finds the existing ids and updates
                ' them.
                mIdCliente += 1
                '==================================
                'Preparación 0010 - Cliente
                '==================================

                mSql = "SELECT COUNT(*) as registros from Clientes "
                ' This existence check decides between Clientes_U and Clientes_I further down.
                mSql &= " WHERE IdCliente = " & mIdCliente.ToString
                mCommand = New SqlCommand(mSql, myConnection, myTransaction)
                reader = mCommand.ExecuteReader()
                reader.Read()
                Ok = (reader.GetValue(0) = 1)
                reader.Close()
                reader = Nothing
                mCommand = Nothing

                'Tipo IVA
                Select Case Row("TIPOIVA").ToString
                    Case "I"
                        mTipoIva = 2
                    Case "C"
                        mTipoIva = 1
                    Case "R"
                        mTipoIva = 3
                    Case "L"
                        mTipoIva = 3
                    Case "M"
                        mTipoIva = 6
                    Case "E"
                        mTipoIva = 4
                    Case Else
                        mTipoIva = 0
                End Select

                TipoDoc = ""
                NroDoc = 0
                If Not String.IsNullOrEmpty(Row("IVA").ToString.Trim) Then
                    ' Dashes and dots are removed first. "20-11111111-2" becomes 20111111112,
                    ' which has 11 digits and is kept as a CUIT with an empty TipoDoc.
                    ' "11.111.111" becomes 11111111, which is stored as a DNI number, and mCuit is
                    ' cleared. A non-numeric value clears mCuit and leaves no document.
                    mCuit = Row("IVA").Trim.Replace("-", "")
                    mCuit = mCuit.Trim.Replace(".", "")
                    If Not IsNumeric(mCuit) Then
                        mCuit = ""
                    Else
                        If mCuit.Length <> 11 Then
                            TipoDoc = "DNI"
                            NroDoc = Long.Parse(mCuit)
                            'e1 mCuit =  autonumerar en el SP sN
                            mCuit = ""
                        End If
                    End If
                Else
                    'e1 mCuit =  autonumerar en el SP sN
                    mCuit = ""
                End If

                'Direccion increíble
                If Not String.IsNullOrEmpty(Row("DIRECCION").ToString.Trim) Then
                    direccion = Row("DIRECCION").ToString
                Else
                    direccion = ""
                End If

                'NOMBRE FANTASIA-RAZÓN SOCIAL
                If Not String.IsNullOrEmpty(Row("NOMBRE").ToString.Trim) Then
                    nombre = Row("NOMBRE").ToString
                Else
                    nombre = ""
                End If

                'NOMBRE FANTASIA
                If Not String.IsNullOrEmpty(Row("NOMBREFANT").ToString.Trim) Then
                    nombrefant = Row("NOMBREFANT").ToString
                Else
                    nombrefant = ""
                End If

                'TELEFONO
                If Not String.IsNullOrEmpty(Row("TELEFONO").ToString.Trim) Then
                    telefono = Row("TELEFONO").ToString
                Else
                    telefono = ""
                End If

                'MAIL
                If Not String.IsNullOrEmpty(Row("EMAIL").ToString.Trim) Then
                    email = Row("EMAIL").ToString
                Else
                    email = ""
                End If

                'CELULAR
                If Not String.IsNullOrEmpty(Row("CELULAR").ToString.Trim) Then
                    celular = Row("CELULAR").ToString
                Else
                    celular = ""
                End If

                If Ok Then
                    ' Apostrophes become ´ so that a name cannot end a string literal in the
                    ' generated SQL text. Each value is trimmed and cut to 100 characters, and the
                    ' email to 50.
                    mSql = Clientes_U(mIdCliente, mIdCliente, Strings.Left(nombre.Trim.Replace("'", "´"), 100), Strings.Left(nombrefant.Trim.Replace("'", "´"), 100), Strings.Left(direccion.Trim.Replace("'", "´"), 100), mCodPos, Strings.Left(telefono.Trim.Replace("'", "´"), 100), Date.Today, 0, Strings.Left(email.Trim.Replace("'", "´"), 50), Strings.Left(celular.Trim.Replace("'", "´"), 100), "", "", "", "", mCodPos, Date.Today, Date.Today, 0.0, 0, 1, CShort(mTipoIva), mCuit, "COD", "1", "", 0, "General", 0.0, 0, 0, 0, True, "", 0, 0, "", False, False, False, 0, 0, 0.0, 0.0, 0, 0, "", "", TipoDoc, NroDoc)
                Else
                    mSql = Clientes_I(mIdCliente, mIdCliente, Strings.Left(nombre.Trim.Replace("'", "´"), 100), Strings.Left(nombrefant.Trim.Replace("'", "´"), 100), Strings.Left(direccion.Trim.Replace("'", "´"), 100), mCodPos, Strings.Left(telefono.Trim.Replace("'", "´"), 100), Date.Today, 0, Strings.Left(email.Trim.Replace("'", "´"), 50), Strings.Left(celular.Trim.Replace("'", "´"), 100), "", "", "", "", mCodPos, Date.Today, Date.Today, 0.0, 0, 1, CShort(mTipoIva), mCuit, "COD", "1", "", 0, "General", 0.0, 0, 0, 0, True, "", 0, 0, "", False, False, False, 0, 0, 0.0, 0.0, 0, 0, "", "", TipoDoc, NroDoc, 0, "", 0)
                End If
                Execute(mSql, Data.CommandType.Text)
                ContadorRegistrosMigrado += 1
            Catch ex As Exception
                ' Every failing row is appended to Migrador_Log.txt in the current directory,
                ' including the ignored primary-key errors.
                Dim sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter("Migrador_Log.txt", True)
                sw.WriteLine(mSql)
                sw.WriteLine(ex.Message)
                sw.Close()
                ' Duplicate-key failures are recognised by the Spanish SQL Server message text.
                ' They are neither shown nor counted as failures.
                If Not ex.Message.Contains("Infracción de la restricción PRIMARY KEY") Then
                    ContadorRegistrosNoMigrados += 1
                    If MessageBox.Show(ex.Message & vbCr & "---------------------------------" & vbCr & mSql & " sigue?", Me.Text, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                        Exit For
                    End If
                End If
            End Try
        Next

        Dim respuesta As DialogResult = DialogResult.Yes
        If ContadorRegistrosNoMigrados > 0 Then
            respuesta = MessageBox.Show("No se migraron " + ContadorRegistrosNoMigrados.ToString + " Clientes. Confirma la actualización ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End If

        ' Nothing is saved unless this Commit runs. It runs when no row failed, or when the user
        ' accepts the failures.
        If respuesta = DialogResult.Yes Then
            myTransaction.Commit()
            ' The total counts the rows written. Skipped rows and duplicate-key rows are left out.
            MessageBox.Show(ContadorRegistrosMigrado.ToString + " Clientes fueron migrados con exito!!!!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            pgb.Value = 0
        Else
            ' No Commit occurs on this path. The caller receives the exception with the
            ' transaction still uncommitted.
            Throw New Exception("No se grabaron los registros")
        End If

    End Sub


#End Region

#Region "Código CUIT/CUIL Válido"

    ' El proceso para calcular el dígito verificador consta de los siguientes pasos:

    '1. Tomar los 10 primeros dígitos del CUIT, es decir desechar el dígito verificador.
    '2. Multiplicar cada dígito de egún esta secuencia: 5,4,3,2,7,6,5,4,3,2
    '3. Las multiplicaciones se suman (obteniendo un número entero)
    '4. Se divide el resultado por 11, nos quedamos con la parte entera del resultado (sin decimales)
    '5. Restamos a 11 el número obtenido en el paso anterior. Si el número es 10 se toma 9 y si es 11 se toma 0 (cero).

    'El dígito verificador siempre da entre 0 y 9.

    'El siguiente código Visual Basic valida si un CUIT es válido:

    Function EsCuitValido(ByVal CUIT As String) As Boolean
        Dim i As Integer
        Dim Acumulacion As Decimal = 0

        ' asegurarnos que el número esté formado por 11 dígitos numéricos
        For i = 0 To 10
            ' A string shorter than 11 characters makes Substring throw instead of returning
            ' False, and characters past the eleventh are never checked. Dashes and dots must be
            ' stripped before calling.
            If Not IsNumeric(CUIT.Substring(i, 1)) Then
                Return False
            End If
        Next i

        ' Calcular el DV
        Dim Digitos(10) As Integer
        Digitos(0) = Integer.Parse(CUIT.Substring(0, 1))
        Digitos(1) = Integer.Parse(CUIT.Substring(1, 1))
        Digitos(2) = Integer.Parse(CUIT.Substring(2, 1))
        Digitos(3) = Integer.Parse(CUIT.Substring(3, 1))
        Digitos(4) = Integer.Parse(CUIT.Substring(4, 1))
        Digitos(5) = Integer.Parse(CUIT.Substring(5, 1))
        Digitos(6) = Integer.Parse(CUIT.Substring(6, 1))
        Digitos(7) = Integer.Parse(CUIT.Substring(7, 1))
        Digitos(8) = Integer.Parse(CUIT.Substring(8, 1))
        Digitos(9) = Integer.Parse(CUIT.Substring(9, 1))
        Digitos(10) = Integer.Parse(CUIT.Substring(10, 1))

        Acumulacion = Digitos(0) * 5
        Acumulacion += Digitos(1) * 4
        Acumulacion += Digitos(2) * 3
        Acumulacion += Digitos(3) * 2
        Acumulacion += Digitos(4) * 7
        Acumulacion += Digitos(5) * 6
        Acumulacion += Digitos(6) * 5
        Acumulacion += Digitos(7) * 4
        Acumulacion += Digitos(8) * 3
        Acumulacion += Digitos(9) * 2
        ' The check digit gets weight 1. This lets the whole 11-digit sum be tested for
        ' divisibility by 11 instead of computing the expected digit, except when step 5 gives
        ' 10 (the first ten digits leave remainder 1): then the check digit is 9.
        Acumulacion += Digitos(10) * 1
        If (Acumulacion - Digitos(10)) Mod 11 = 1 Then Return Digitos(10) = 9

        ' Acumulacion is Decimal, so dividing by 11 keeps the fraction. Otherwise the CUIT is valid
        ' only when the weighted sum is an exact multiple of 11. Example: 20111111112 gives
        ' 10+0+3+2+7+6+5+4+3+2+2 = 44, and 44/11 = 4, so it is valid.
        Acumulacion = Acumulacion / 11

        ' el numero es entero?... si se puede dividir por 11
        'en forma exacta
        Return (Acumulacion = Int(Acumulacion))
    End Function

#End Region

End Class
