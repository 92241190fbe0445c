Imports System.IO
Imports System.Data.SqlClient

Partial Public Class Migrador
    Inherits System.Windows.Forms.Form

#Region "Migrar Productos"

    ''' <summary>
    ''' Migrates products in one transaction. Each product row is inserted or updated, and then,
    ''' depending on the options checked, its supplier links and its per-branch stock and price rows
    ''' are rewritten. The commit happens once, after the loop.
    ''' </summary>
    Public Sub MigrarProductos()
        CreateConnection()
        myConnection.Open()
        myTransaction = myConnection.BeginTransaction()
        myCommand = myProvider.CreateCommand()
        myCommand.Connection = myConnection
        myCommand.Transaction = myTransaction
        myCommand.CommandType = CommandType.Text

        Dim objDialogo As DialogResult
        Dim CodigoAlternativo As String
        Dim ExisteProducto As Boolean
        Dim ExisteProveedor As Boolean
        Dim CantidadNoMigrados As Integer = 0
        Dim ProductosMigrados As Integer = 0
        Dim CantidadMinima As Integer = 1
        Dim k As Integer = 0
        Dim fechaStock As Date
        Dim CostoLista As Decimal
        Dim SqlDR As SqlDataReader
        Dim strSQL As String = ""
        Dim IdSubRubro As Integer = 0
        Dim IdRubro As Integer = 0
        Dim IdMarca As Integer = 0
        Dim CostRepImp_01 As Decimal = 0
        Dim CostLisPesos_01 As Decimal = 0
        Dim CostLis_01 As Decimal = 0
        Dim Stkmin_01 As Decimal = 0
        Dim Stkopt_01 As Decimal = 0
        Dim stkmax_01 As Decimal = 0
        Dim Cant_Sucursales As Integer
        Dim myCommand2 As SqlCommand
        Dim CostoDescuento1 As Decimal
        Dim CostoDescuento2 As Decimal
        Dim CostoDescuento3 As Decimal
        Dim CostoDescuento4 As Decimal
        Dim CostoDescuento5 As Decimal
        ' PrecioAlternativo and CodigoAlternativo are never reassigned in this method, so every
        ' row passes 0 and an empty string for them.
        Dim PrecioAlternativo As Integer = 0
        CodigoAlternativo = ""
        Dim IvaIncluido As String = ""
        Dim Descripcion As String
        Dim PorcentajeIva As Decimal = 0

        ' The branch count is read once, before the loop. The per-branch writes below use branch
        ' numbers 1 through this count.
        strSQL = "SELECT COUNT(*) as registros from Sucursales"
        myCommand2 = New SqlCommand(strSQL, myConnection, myTransaction)

        SqlDR = myCommand2.ExecuteReader
        SqlDR.Read()
        ' The count is parsed from its text. With zero branches, the per-branch loop writes
        ' nothing.
        Cant_Sucursales = Integer.Parse(SqlDR.GetValue(0).ToString)
        SqlDR.Close()
        SqlDR = Nothing
        myCommand2 = Nothing

        pgb.Maximum = Me.DSMigrador.Tables("Productos").Rows.Count
        pgb.Minimum = 0
        pgb.Value = 0
        Dim CodigoProducto As String

        ' Each source row is handled in its own Try, so one failing row does not end the run
        ' unless the user chooses to stop.
        For Each matProductos As DataRow In Me.DSMigrador.Tables("Productos").Rows
            ' Lets the form repaint the progress bar between rows.
            Application.DoEvents()
            Dim descripcion2 As String
            Dim CodProv1 As Long
            Dim CodProv2 As Long
            Dim CodProv3 As Long
            Dim monedaPrecioAlternativo As String
            Dim drMarca As DataRow
            Dim drSubrubro As DataRow
            Dim DescuentosCosto1 As Decimal
            Dim DescuentosCosto2 As Decimal
            Dim DescuentosCosto3 As Decimal
            Dim DescuentosPrecio1 As Decimal
            Dim DescuentosPrecio2 As Decimal
            Dim DescuentosPrecio3 As Decimal
            Try
                ' k advances for every row, including those skipped for a blank code, so the bar
                ' ends at its maximum.
                k = k + 1
                pgb.Value = k
                ' Rows with a blank CODIGO are skipped entirely and are not counted as migrated.
                If Not String.IsNullOrEmpty(matProductos("CODIGO").ToString.Trim) Then
                    ' The trimmed code, at most 15 characters, is the IdProducto used in every
                    ' statement for this row. Two source codes that agree in their first 15
                    ' characters therefore target the same product.
                    CodigoProducto = Strings.Left(matProductos("CODIGO").ToString.Trim, 15)

                    strSQL = "SELECT COUNT(*) as registros from Productos "
                    strSQL = strSQL & " WHERE IdProducto = @IdProducto"
                    ' The lookup shares myTransaction, so a code repeated in the source finds the
                    ' product inserted earlier in this run and takes the update path.
                    myCommand2 = New SqlCommand(strSQL, myConnection, myTransaction)
                    myCommand2.Parameters.AddWithValue("@IdProducto", CodigoProducto)
                    SqlDR = myCommand2.ExecuteReader
                    SqlDR.Read()
                    ' Exactly one matching row means the product exists. This flag picks insert or
                    ' update here, and again in the per-branch and supplier sections.
                    ExisteProducto = SqlDR.GetValue(0) = 1 ' Si ya existe el producto
                    SqlDR.Close()
                    SqlDR = Nothing
                    myCommand2 = Nothing

                    ' CantidadMinima is reset for each row before being passed to Productos_I.
                    CantidadMinima = 1
                    drMarca = Nothing
                    ' A GRUPO found in Marcas, with apostrophes removed for the lookup, becomes
                    ' IdMarca through an implicit Integer conversion of the original text. A null
                    ' or unknown GRUPO falls back to 100.
                    If Not IsDBNull(matProductos("GRUPO")) Then ' Marca va a Grupo
                        drMarca = GetMarca(matProductos("GRUPO").ToString.Replace("'", ""))
                        If Not drMarca Is Nothing Then
                            IdMarca = matProductos("GRUPO").ToString
                        Else
                            IdMarca = 100
                        End If
                    Else
                        IdMarca = 100
                    End If

                    drSubrubro = Nothing
                    If Not IsDBNull(matProductos("SUBRUBRO")) Then
                        ' SUBRUBRO is scaled by 100 as in MigrarRubros, so 12.05 looks up subrubro
                        ' 1205.
                        drSubrubro = GetIdSubRubro(Convert.ToInt32(CType(matProductos("SUBRUBRO"), Decimal) * 100))
                    End If
                    If Not drSubrubro Is Nothing Then
                        IdRubro = drSubrubro("IdRubro")
                        ' When the subrubro is found, both ids come from its row; otherwise both
                        ' are 9999. Either way they are set on every row, so nothing carries over
                        ' from the previous product.
                        IdSubRubro = drSubrubro("IdSubRubro")
                    Else
                        IdRubro = 9999
                        IdSubRubro = 9999
                    End If

                    ' MONEDA defaults to "P". Only "D" maps to 2 in the Productos_I call; every
                    ' other value maps to 1.
                    monedaPrecioAlternativo = "P"
                    If Not IsDBNull(matProductos("MONEDA")) Then
                        monedaPrecioAlternativo = matProductos("MONEDA").ToString
                    End If

                    ' The description is trimmed, has apostrophes turned into ´ and is cut to 60
                    ' characters. The replacements on the next line swap single characters, so the
                    ' limit still holds.
                    Descripcion = Strings.Left(matProductos("DESCRIP").Trim.Replace("'", "´"), 60)
                    Descripcion = Descripcion.Replace("Ð", "Ñ").Replace(",", ".").Replace("║", "º").Replace("░", "°").Replace("▄", "Ü")

                    ' DBNull.ToString gives an empty string, so a null DESCRIP2 also yields "".
                    ' Otherwise the text is trimmed, has apostrophes replaced and is cut to 300
                    ' characters.
                    If Not String.IsNullOrEmpty(matProductos("DESCRIP2").ToString) Then
                        descripcion2 = Strings.Left(matProductos("DESCRIP2").Trim.Replace("'", "´"), 300)
                    Else
                        descripcion2 = ""
                    End If
                    ' Volume discounts on cost keep their sign and are parsed with the thread
                    ' culture's decimal point: "12.5" gives 12.5, and an empty or null field gives
                    ' 0.
                    If Not String.IsNullOrEmpty(matProductos("BONVOLC1").ToString) Then
                        DescuentosCosto1 = Decimal.Parse(matProductos("BONVOLC1").ToString)
                    Else
                        DescuentosCosto1 = 0
                    End If

                    If Not String.IsNullOrEmpty(matProductos("BONVOLC2").ToString) Then
                        DescuentosCosto2 = Decimal.Parse(matProductos("BONVOLC2").ToString)
                    Else
                        DescuentosCosto2 = 0
                    End If

                    If Not String.IsNullOrEmpty(matProductos("BONVOLC3").ToString) Then
                        DescuentosCosto3 = Decimal.Parse(matProductos("BONVOLC3").ToString)
                    Else
                        DescuentosCosto3 = 0
                    End If

                    ' Volume discounts on price are negated: "12.5" gives -12.5.
                    If Not String.IsNullOrEmpty(matProductos("BONVOLP1").ToString) Then
                        DescuentosPrecio1 = Decimal.Parse(matProductos("BONVOLP1").ToString) * (-1)
                    Else
                        DescuentosPrecio1 = 0
                    End If

                    If Not String.IsNullOrEmpty(matProductos("BONVOLP2").ToString) Then
                        DescuentosPrecio2 = Decimal.Parse(matProductos("BONVOLP2").ToString) * (-1)
                    Else
                        DescuentosPrecio2 = 0
                    End If

                    If Not String.IsNullOrEmpty(matProductos("BONVOLP3").ToString) Then
                        DescuentosPrecio3 = Decimal.Parse(matProductos("BONVOLP3").ToString) * (-1)
                    Else
                        DescuentosPrecio3 = 0
                    End If

                    ' CodProv1 is 0 when CODPROV matches no supplier. It is passed to both
                    ' Productos_I and Productos_U.
                    CodProv1 = GetIdProveedor(matProductos("CODPROV").ToString)

                    If Not String.IsNullOrEmpty(matProductos("PRECIOOF").ToString) Then
                        ' Only a first character of "1" marks the price as VAT-included ("SI").
                        ' Any other value, or an empty field, gives "NO".
                        IvaIncluido = IIf(matProductos("PRECIOOF").ToString.Substring(0, 1) = "1", "SI", "NO")
                    Else
                        IvaIncluido = "NO"
                    End If

                    If Not String.IsNullOrEmpty(matProductos("IVA").ToString) Then
                        ' The trimmed code is compared numerically with the cases. "0" and "4"
                        ' give 0, "2" gives 10.5, "3" gives 27, and any other number gives 21, as
                        ' an empty field does. Text that is not a number cannot be converted and
                        ' throws into the row's Catch.
                        Select Case matProductos("IVA").ToString.Trim
                            Case 0, 4
                                PorcentajeIva = 0
                            Case 2
                                PorcentajeIva = 10.5
                            Case 3
                                PorcentajeIva = 27
                            Case Else
                                PorcentajeIva = 21
                        End Select
                    Else
                        PorcentajeIva = 21
                    End If

                    ' A new product is inserted with the values computed above. The literal
                    ' arguments in this list are the same for every product.
                    If Not ExisteProducto Then
                        strSQL = Productos_I(CodigoProducto, Descripcion, 0, CodigoAlternativo, IdMarca, 0, IdRubro, IdSubRubro, 0, "IVA", PorcentajeIva, 0, True, True, False, False, "", False, False, descripcion2, False, False, True, True, CInt(IIf(monedaPrecioAlternativo = "D", 2, 1)), False, False, False, "", "", "", "", 0, True, CantidadMinima, 0, 0, "", "", True, False, False, False, "", False, 1, CodProv1, "", "", False, DescuentosCosto1, DescuentosCosto2, DescuentosCosto3, DescuentosPrecio1, DescuentosPrecio2, DescuentosPrecio3, False, Nothing, Nothing, 0, 0, 0, 0, 0, IvaIncluido)
                        Execute(strSQL, CommandType.Text)
                    Else
                        ' For an existing product, checking rdbProductosProveedoresHabituales
                        ' refreshes its supplier links instead of updating the product row.
                        If rdbProductosProveedoresHabituales.Checked Then
                            'Actualizacion de precios historicamente por proveedor
                            strSQL = "SELECT COUNT(*) as registros from Proveedores "
                            strSQL = strSQL & " WHERE IdProveedorNativo = @IdProveedorNativo"
                            myCommand2 = New SqlCommand(strSQL, myConnection, myTransaction)
                            myCommand2.Parameters.AddWithValue("@IdProveedorNativo", matProductos("CODPROV").ToString)
                            SqlDR = myCommand2.ExecuteReader
                            SqlDR.Read()
                            ' The supplier refresh runs only when CODPROV matches exactly one
                            ' supplier.
                            ExisteProveedor = SqlDR.GetValue(0) = 1 ' Si ya existe el proveedor
                            SqlDR.Close()
                            SqlDR = Nothing
                            myCommand2 = Nothing
                            If ExisteProveedor Then
                                'Determino descuentos por costo
                                If Not String.IsNullOrEmpty(matProductos("BONICO1").ToString) Then
                                    ' Cost discounts BONICO1 to BONICO5 are negated, so "10" gives
                                    ' -10, and an empty field gives 0. These discounts and
                                    ' COSTOLISTA go only on the main supplier's link.
                                    CostoDescuento1 = Decimal.Parse(matProductos("BONICO1").ToString) * (-1)
                                Else
                                    CostoDescuento1 = 0
                                End If

                                If Not String.IsNullOrEmpty(matProductos("BONICO2").ToString) Then
                                    CostoDescuento2 = Decimal.Parse(matProductos("BONICO2").ToString) * (-1)
                                Else
                                    CostoDescuento2 = 0
                                End If

                                If Not String.IsNullOrEmpty(matProductos("BONICO3").ToString) Then
                                    CostoDescuento3 = Decimal.Parse(matProductos("BONICO3").ToString) * (-1)
                                Else
                                    CostoDescuento3 = 0
                                End If

                                If Not String.IsNullOrEmpty(matProductos("BONICO4").ToString) Then
                                    CostoDescuento4 = Decimal.Parse(matProductos("BONICO4").ToString) * (-1)
                                Else
                                    CostoDescuento4 = 0
                                End If

                                If Not String.IsNullOrEmpty(matProductos("BONICO5").ToString) Then
                                    CostoDescuento5 = Decimal.Parse(matProductos("BONICO5").ToString) * (-1)
                                Else
                                    CostoDescuento5 = 0
                                End If

                                If Not String.IsNullOrEmpty(matProductos("COSTOLISTA").ToString) Then
                                    CostoLista = Decimal.Parse(matProductos("COSTOLISTA").ToString)
                                Else
                                    CostoLista = 0
                                End If

                                Dim ProveedorNativo1 As String = String.Empty
                                Dim ProveedorNativo2 As String = String.Empty
                                Dim ProveedorNativo3 As String = String.Empty
                                Dim ProveedorNativo4 As String = String.Empty
                                Dim ProveedoresNativos As String = String.Empty
                                ' PROVEEDOR packs up to four 5-character supplier codes. Only
                                ' lengths of exactly 5, 10, 15 or 20 are split: "0001200034"
                                ' yields "00012" and "00034", and any other length leaves every
                                ' code empty.
                                ProveedoresNativos = matProductos("PROVEEDOR").ToString
                                If ProveedoresNativos <> "" Then
                                    If ProveedoresNativos.Length = 5 Then
                                        ProveedorNativo1 = ProveedoresNativos.Substring(0, 5)
                                    Else
                                        If ProveedoresNativos.Length = 10 Then
                                            ProveedorNativo1 = ProveedoresNativos.Substring(0, 5)
                                            ProveedorNativo2 = ProveedoresNativos.Substring(5, 5)
                                        Else
                                            If ProveedoresNativos.Length = 15 Then
                                                ProveedorNativo1 = ProveedoresNativos.Substring(0, 5)
                                                ProveedorNativo2 = ProveedoresNativos.Substring(5, 5)
                                                ProveedorNativo3 = ProveedoresNativos.Substring(10, 5)
                                            Else
                                                If ProveedoresNativos.Length = 20 Then
                                                    ProveedorNativo1 = ProveedoresNativos.Substring(0, 5)
                                                    ProveedorNativo2 = ProveedoresNativos.Substring(5, 5)
                                                    ProveedorNativo3 = ProveedoresNativos.Substring(10, 5)
                                                    ProveedorNativo4 = ProveedoresNativos.Substring(15, 5)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Deleting before inserting makes a rerun replace the link for
                                ' this product and supplier instead of adding a second one.
                                ' CODIGOPRO is stored as the supplier's product code.
                                strSQL = ProductosProveedores_D(CodProv1, CodigoProducto)
                                Execute(strSQL, CommandType.Text)
                                strSQL = ProductosProveedores_I(CodProv1, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, CostoLista, CostoDescuento1, CostoDescuento2, CostoDescuento3, CostoDescuento4, CostoDescuento5, 0)
                                Execute(strSQL, CommandType.Text)

                                ' Additional suppliers get links with zero cost and zero
                                ' discounts. A code that resolves to 0 is skipped.
                                If ProveedorNativo2 <> "" Then
                                    CodProv2 = GetIdProveedor(ProveedorNativo2)
                                    If CodProv2 <> 0 Then
                                        strSQL = ProductosProveedores_D(CodProv2, CodigoProducto)
                                        Execute(strSQL, CommandType.Text)
                                        strSQL = ProductosProveedores_I(CodProv2, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If
                                End If

                                If ProveedorNativo3 <> "" Then

                                    CodProv3 = GetIdProveedor(ProveedorNativo3)
                                    If CodProv3 <> 0 Then
                                        strSQL = ProductosProveedores_D(CodProv3, CodigoProducto)
                                        Execute(strSQL, CommandType.Text)
                                        strSQL = ProductosProveedores_I(CodProv3, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If
                                End If

                                If ProveedorNativo4 <> "" Then
                                    Dim CodProv4 As Long = GetIdProveedor(ProveedorNativo4)
                                    If CodProv4 <> 0 Then
                                        strSQL = ProductosProveedores_D(CodProv4, CodigoProducto)
                                        Execute(strSQL, CommandType.Text)
                                        strSQL = ProductosProveedores_I(CodProv4, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If
                                End If
                            End If
                        Else
                            ' Without the refresh option, Productos_U rewrites the description,
                            ' brand, category, VAT rate, discounts, main supplier and VAT-included
                            ' flag of the existing product.
                            strSQL = Productos_U(CodigoProducto, Descripcion, IdMarca, IdRubro, IdSubRubro, PorcentajeIva, descripcion2, DescuentosCosto1, DescuentosCosto2, DescuentosCosto3, DescuentosPrecio1, DescuentosPrecio2, DescuentosPrecio3, CodProv1, IvaIncluido)
                            Execute(strSQL, CommandType.Text)
                        End If
                    End If

                    ' Runs for both new and existing products whenever rdbProductosYRelacionados
                    ' is checked. It writes per-branch stock and prices, then the supplier links.
                    If rdbProductosYRelacionados.Checked Then

                        If Not String.IsNullOrEmpty(matProductos("COSTOLISTA").ToString) Then
                            ' List cost, replacement cost and price are rounded to four decimals.
                            ' CDec reads them with the thread culture set at load.
                            CostLis_01 = Decimal.Round(CDec(matProductos("COSTOLISTA")), 4)
                        Else
                            CostLis_01 = 0
                        End If

                        'Costo Informatico opcional dependiendo la anterior migracion
                        If Not String.IsNullOrEmpty(matProductos("COSTO").ToString) Then
                            CostRepImp_01 = Decimal.Round(CDec(matProductos("COSTO")), 4)
                        Else
                            CostRepImp_01 = 0
                        End If

                        If Not String.IsNullOrEmpty(matProductos("PRECIO").ToString) Then
                            CostLisPesos_01 = Decimal.Round(CDec(matProductos("PRECIO")), 4)
                        Else
                            CostLisPesos_01 = 0
                        End If

                        ' Stock totals restart at zero for each product.
                        Stkmin_01 = 0
                        Stkopt_01 = 0
                        stkmax_01 = 0

                        Dim DR_Stock As DataRow
                        ' The whole stock table is scanned for every product, and all rows with
                        ' the same code are summed: two rows with STKCAN_01 of 3 and 2 give 5.
                        ' Null columns are skipped.
                        For Each DR_Stock In Me.DSMigrador.Tables("ProductosStock").Rows
                            If DR_Stock("CODIGO") = CodigoProducto Then
                                If Not IsDBNull(DR_Stock("STKCAN_01")) Then Stkmin_01 += Decimal.Round(CDec(DR_Stock("STKCAN_01")), 4)
                                If Not IsDBNull(DR_Stock("OPTIMO")) Then Stkopt_01 += Decimal.Round(CDec(DR_Stock("OPTIMO")), 4)
                                If Not IsDBNull(DR_Stock("MAXIMO")) Then stkmax_01 += Decimal.Round(CDec(DR_Stock("MAXIMO")), 4)
                            End If
                        Next

                        ' A valid FECHACOSTO, read day first under the thread culture, becomes the
                        ' date for the branch and price rows. A null or unparsable value falls
                        ' back to the current time.
                        If Not IsDBNull(matProductos("FECHACOSTO")) Then
                            If IsDate(matProductos("FECHACOSTO").ToString) Then
                                fechaStock = Date.Parse(matProductos("FECHACOSTO").ToString)
                            Else
                                fechaStock = Date.Now
                            End If
                        Else
                            fechaStock = Date.Now
                        End If

                        ' Every branch from 1 to the count gets the same costs, stock totals and
                        ' date. Insert or update follows ExisteProducto, so a product inserted
                        ' earlier in this row gets insert statements here too.
                        For i As Integer = 1 To Cant_Sucursales
                            If Not ExisteProducto Then

                                strSQL = ProductosSucursales_I(CodigoProducto, i, CostLis_01, CostRepImp_01, Stkmin_01, 0, Stkopt_01, stkmax_01, "Admin", fechaStock)
                            Else

                                strSQL = ProductosSucursales_U(CodigoProducto, i, CostLis_01, CostRepImp_01, Stkmin_01, 0, Stkopt_01, stkmax_01, "Admin", fechaStock)
                            End If
                            Execute(strSQL, CommandType.Text)

                            ' The branch price row always uses PrecioAlternativo 0 together with
                            ' the rounded PRECIO value.
                            If Not ExisteProducto Then
                                strSQL = ProductosSucursalesPrecios_I(CodigoProducto, i, PrecioAlternativo, CostLisPesos_01, fechaStock, "Admin")

                            Else
                                strSQL = ProductosSucursalesPrecios_U(CodigoProducto, i, PrecioAlternativo, CostLisPesos_01, fechaStock, "Admin")

                            End If
                            Execute(strSQL, CommandType.Text)
                        Next

                        'Actualizacion de precios historicamente por proveedor
                        strSQL = "SELECT COUNT(*) as registros from Proveedores "
                        ' This check repeats the one in the supplier-refresh branch, because this
                        ' section can run when that branch did not.
                        strSQL = strSQL & " WHERE IdProveedorNativo = @IdProveedorNativo"
                        myCommand2 = New SqlCommand(strSQL, myConnection, myTransaction)
                        myCommand2.Parameters.AddWithValue("@IdProveedorNativo", matProductos("CODPROV").ToString)
                        SqlDR = myCommand2.ExecuteReader
                        SqlDR.Read()
                        ExisteProveedor = SqlDR.GetValue(0) = 1 ' Si ya existe el proveedor
                        SqlDR.Close()
                        SqlDR = Nothing
                        myCommand2 = Nothing
                        If ExisteProveedor Then

                            'Determino descuentos por costo
                            If Not String.IsNullOrEmpty(matProductos("BONICO1").ToString) Then
                                ' Computes the same negated cost discounts and list cost as the
                                ' refresh branch above.
                                CostoDescuento1 = Decimal.Parse(matProductos("BONICO1").ToString) * (-1)
                            Else
                                CostoDescuento1 = 0
                            End If

                            If Not String.IsNullOrEmpty(matProductos("BONICO2").ToString) Then
                                CostoDescuento2 = Decimal.Parse(matProductos("BONICO2").ToString) * (-1)
                            Else
                                CostoDescuento2 = 0
                            End If

                            If Not String.IsNullOrEmpty(matProductos("BONICO3").ToString) Then
                                CostoDescuento3 = Decimal.Parse(matProductos("BONICO3").ToString) * (-1)
                            Else
                                CostoDescuento3 = 0
                            End If

                            If Not String.IsNullOrEmpty(matProductos("BONICO4").ToString) Then
                                CostoDescuento4 = Decimal.Parse(matProductos("BONICO4").ToString) * (-1)
                            Else
                                CostoDescuento4 = 0
                            End If

                            If Not String.IsNullOrEmpty(matProductos("BONICO5").ToString) Then
                                CostoDescuento5 = Decimal.Parse(matProductos("BONICO5").ToString) * (-1)
                            Else
                                CostoDescuento5 = 0
                            End If

                            If Not String.IsNullOrEmpty(matProductos("COSTOLISTA").ToString) Then
                                CostoLista = Decimal.Parse(matProductos("COSTOLISTA").ToString)
                            Else
                                CostoLista = 0
                            End If

                            Dim ProveedorNativo1 As String = String.Empty
                            Dim ProveedorNativo2 As String = String.Empty
                            Dim ProveedorNativo3 As String = String.Empty
                            Dim ProveedorNativo4 As String = String.Empty
                            Dim ProveedoresNativos As String = String.Empty
                            ' Splits PROVEEDOR into 5-character codes in the same way as above.
                            ProveedoresNativos = matProductos("PROVEEDOR").ToString
                            If ProveedoresNativos <> "" Then
                                If ProveedoresNativos.Length = 5 Then
                                    ProveedorNativo1 = ProveedoresNativos.Substring(0, 5)
                                Else
                                    If ProveedoresNativos.Length = 10 Then
                                        ProveedorNativo1 = ProveedoresNativos.Substring(0, 5)
                                        ProveedorNativo2 = ProveedoresNativos.Substring(5, 5)
                                    Else
                                        If ProveedoresNativos.Length = 15 Then
                                            ProveedorNativo1 = ProveedoresNativos.Substring(0, 5)
                                            ProveedorNativo2 = ProveedoresNativos.Substring(5, 5)
                                            ProveedorNativo3 = ProveedoresNativos.Substring(10, 5)
                                        Else
                                            If ProveedoresNativos.Length = 20 Then
                                                ProveedorNativo1 = ProveedoresNativos.Substring(0, 5)
                                                ProveedorNativo2 = ProveedoresNativos.Substring(5, 5)
                                                ProveedorNativo3 = ProveedoresNativos.Substring(10, 5)
                                                ProveedorNativo4 = ProveedoresNativos.Substring(15, 5)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' A new product has no links yet, so they are only inserted. Here the
                            ' main supplier's link is written without a date.
                            If Not ExisteProducto Then
                                strSQL = ProductosProveedores_I(CodProv1, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, CostoLista, CostoDescuento1, CostoDescuento2, CostoDescuento3, CostoDescuento4, CostoDescuento5, 0)
                                Execute(strSQL, CommandType.Text)

                                If ProveedorNativo2 <> "" Then
                                    CodProv2 = GetIdProveedor(ProveedorNativo2)
                                    If CodProv2 <> 0 Then
                                        strSQL = ProductosProveedores_I(CodProv2, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If
                                End If
                                If ProveedorNativo3 <> "" Then
                                    CodProv3 = GetIdProveedor(ProveedorNativo3)
                                    If CodProv3 <> 0 Then
                                        strSQL = ProductosProveedores_I(CodProv3, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If
                                End If
                                If ProveedorNativo4 <> "" Then
                                    Dim CodProv4 As Long = GetIdProveedor(ProveedorNativo4)
                                    If CodProv4 <> 0 Then
                                        strSQL = ProductosProveedores_I(CodProv4, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If

                                End If
                            Else
                                ' An existing product's links are deleted and reinserted. Here the
                                ' main supplier's link gets fechaStock as its date, unlike the
                                ' insert path for new products.
                                strSQL = ProductosProveedores_D(CodProv1, CodigoProducto)
                                Execute(strSQL, CommandType.Text)
                                strSQL = ProductosProveedores_I(CodProv1, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, fechaStock, CostoLista, CostoDescuento1, CostoDescuento2, CostoDescuento3, CostoDescuento4, CostoDescuento5, 0)
                                Execute(strSQL, CommandType.Text)
                                If ProveedorNativo2 <> "" Then
                                    CodProv2 = GetIdProveedor(ProveedorNativo2)
                                    If CodProv2 <> 0 Then
                                        strSQL = ProductosProveedores_D(CodProv2, CodigoProducto)
                                        Execute(strSQL, CommandType.Text)
                                        strSQL = ProductosProveedores_I(CodProv2, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If
                                End If
                                If ProveedorNativo3 <> "" Then
                                    CodProv3 = GetIdProveedor(ProveedorNativo3)
                                    If CodProv3 <> 0 Then
                                        strSQL = ProductosProveedores_D(CodProv3, CodigoProducto)
                                        Execute(strSQL, CommandType.Text)
                                        strSQL = ProductosProveedores_I(CodProv3, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If
                                End If
                                If ProveedorNativo4 <> "" Then
                                    Dim CodProv4 As Long = GetIdProveedor(ProveedorNativo4)
                                    If CodProv4 <> 0 Then
                                        strSQL = ProductosProveedores_D(CodProv4, CodigoProducto)
                                        Execute(strSQL, CommandType.Text)
                                        strSQL = ProductosProveedores_I(CodProv4, CodigoProducto, matProductos("CODIGOPRO").ToString, 0, Nothing, 0, 0, 0, 0, 0, 0, 0)
                                        Execute(strSQL, CommandType.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Counts rows that reached this point without an exception, whether they were
                    ' inserted or updated.
                    ProductosMigrados += 1
                End If
            Catch ex As Exception
                ' The statement last built is appended to Migrador_Log.txt with the error. It may
                ' come from an earlier step of this row than the one that failed.
                Dim objReporteExcepciones As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter("Migrador_Log.txt", True)
                objReporteExcepciones.WriteLine(strSQL)
                objReporteExcepciones.WriteLine(ex.Message)
                objReporteExcepciones.Close()
                ' Primary key violations are only logged. Other errors are counted, and the user
                ' may stop the loop, which still leads to the commit prompt.
                If Not ex.Message.Contains("Infracción de la restricción PRIMARY KEY") Then
                    CantidadNoMigrados += 1
                    If MessageBox.Show(ex.Message & vbCr & _
                        "---------------------------------" & vbCr & strSQL & " sigue?", Me.Text, _
                        MessageBoxButtons.YesNo) = DialogResult.No Then Exit For
                End If
            End Try

        Next

        ' With no counted failures the transaction commits without asking. Otherwise the user
        ' confirms, and declining throws so that btnMigrarDatos_Click rolls the transaction back.
        objDialogo = DialogResult.Yes
        If CantidadNoMigrados > 0 Then
            objDialogo = MessageBox.Show("No se migraron " & CantidadNoMigrados.ToString & " Productos. Confirma la actualizacion ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End If
        If objDialogo = DialogResult.Yes Then
            ' hace commit
            myTransaction.Commit()
            MessageBox.Show(CStr(ProductosMigrados) & " Productos fueron migrados con exito!!!!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            pgb.Value = 0
        Else
            Throw New Exception("No se grabaron los registros")
        End If

    End Sub

#End Region

End Class
