Imports System.Text

''' <summary>
''' Escribe las tablas dBASE III / Clipper que lee "Cargar Información": cada una con sus filas, un
''' registro borrado al final, el memo (.DBT) si tiene campos M y el índice (.NTX) que se copia con ella.
''' </summary>
Module Dbf

    ''' <summary>
    ''' Code page 850 gives one byte per character, so the byte count of a padded field equals its
    ''' width.
    ''' </summary>
    Private ReadOnly Dos850 As Encoding = Encoding.GetEncoding(850)

    ''' <summary>campos: "NOMBRE:C:30", "NOMBRE:N:12:2", "NOMBRE:D", "NOMBRE:L" o "NOMBRE:M".</summary>
    Public Sub Escribir(ByVal carpeta As String, ByVal tabla As String, ByVal campos() As String, ByVal ParamArray filas()() As Object)
        Dim defs = campos.Select(Function(c) c.Split(":"c)).ToArray
        ' Widths are fixed for D (8), L (1) and M (10, a block number); C and N take the third
        ' part. For example, "SUBRUBRO:N:6:2" gives 6.
        Dim largos = defs.Select(Function(d) If(d(1) = "D", 8, If(d(1) = "L", 1, If(d(1) = "M", 10, CInt(d(2)))))).ToArray
        Dim memos As New List(Of String)
        ' The extra byte is the deletion flag that starts every record.
        Dim largoRegistro = 1 + largos.Sum
        Using dbf As New BinaryWriter(File.Create(Path.Combine(carpeta, tabla & ".DBF")))
            ' 0x83 marks a table with a memo file, and 0x03 a table without one.
            dbf.Write(CByte(If(defs.Any(Function(d) d(1) = "M"), &H83, &H3)))
            dbf.Write(New Byte() {126, 1, 1})
            ' This Int32 count includes the trailing deleted record, so two rows write 3.
            dbf.Write(filas.Length + 1)
            ' Header length is 32 fixed bytes, 32 per field and one terminator byte; two fields
            ' give 97.
            dbf.Write(CUShort(32 + 32 * defs.Length + 1))
            dbf.Write(CUShort(largoRegistro))
            dbf.Write(New Byte(19) {})
            For i = 0 To defs.Length - 1
                ' The name occupies 11 zero-padded bytes, so longer names are cut off by the copy.
                Dim nombre(10) As Byte
                Encoding.ASCII.GetBytes(defs(i)(0)).CopyTo(nombre, 0)
                dbf.Write(nombre)
                dbf.Write(CByte(AscW(defs(i)(1))))
                dbf.Write(New Byte(3) {})
                dbf.Write(CByte(largos(i)))
                dbf.Write(CByte(If(defs(i).Length > 3, CInt(defs(i)(3)), 0)))
                dbf.Write(New Byte(13) {})
            Next
            dbf.Write(CByte(&HD))
            ' The loop runs one step past the rows to write the extra deleted record.
            For r = 0 To filas.Length
                ' El último registro está borrado ("*"), con todos sus campos en blanco.
                Dim fila = If(r < filas.Length, filas(r), New Object(defs.Length - 1) {})
                dbf.Write(CByte(AscW(If(r < filas.Length, " "c, "*"c))))
                For i = 0 To defs.Length - 1
                    Dim texto As String
                    Dim valor = fila(i)
                    Select Case defs(i)(1)
                        ' Strings and Nothing give a blank field. Numbers are formatted with the
                        ' declared decimals in the invariant culture and right-aligned, so 12.05
                        ' in N:6:2 becomes " 12.05".
                        Case "N" : texto = If(valor Is Nothing OrElse TypeOf valor Is String, "", CDec(valor).ToString("F" & defs(i)(3), Globalization.CultureInfo.InvariantCulture)).PadLeft(largos(i))
                        ' 8 digits, matching the width of 8 chosen for D.
                        Case "D" : texto = If(valor Is Nothing, "", CDate(valor).ToString("yyyyMMdd"))
                        ' "?" is the unset value for a logical field.
                        Case "L" : texto = If(valor Is Nothing, "?", If(CBool(valor), "T", "F"))
                        Case "M"
                            If valor IsNot Nothing Then memos.Add(CStr(valor))
                            ' The block number is taken after the Add, so the first memo points to
                            ' block 1; block 0 is the DBT header.
                            texto = If(valor Is Nothing, "", memos.Count.ToString.PadLeft(10))
                        Case Else : texto = If(CStr(valor), "")
                    End Select
                    ' Padding and then cutting makes every field exactly its width, so longer text
                    ' is truncated.
                    dbf.Write(Dos850.GetBytes(texto.PadRight(largos(i)).Substring(0, largos(i))))
                Next
            Next
            dbf.Write(CByte(&H1A))
        End Using
        If memos.Count > 0 Then
            ' One 512-byte header block is followed by one block per memo.
            Dim dbt((memos.Count + 1) * 512 - 1) As Byte
            ' The header begins with the next free block number, which is the block after the last
            ' memo.
            BitConverter.GetBytes(memos.Count + 1).CopyTo(dbt, 0)
            For m = 0 To memos.Count - 1
                Dim bytes = Dos850.GetBytes(memos(m))
                bytes.CopyTo(dbt, (m + 1) * 512)
                ' Each memo ends with two 0x1A bytes.
                dbt((m + 1) * 512 + bytes.Length) = &H1A
                dbt((m + 1) * 512 + bytes.Length + 1) = &H1A
            Next
            File.WriteAllBytes(Path.Combine(carpeta, tabla & ".DBT"), dbt)
        End If
        ' The NTX file is 1024 zero bytes that are only written so that the copy has a file to
        ' take along with the table.
        File.WriteAllBytes(Path.Combine(carpeta, tabla & ".NTX"), New Byte(1023) {})
    End Sub

    ''' <summary>Las ocho tablas que copia CopiarArchivos, de dos filas o más cada una.</summary>
    Public Sub EscribirOrigen(ByVal carpeta As String)
        Escribir(carpeta, "GRUPOS", {"NUMERO:N:4:0", "DESCRIP:C:30"}, {1, "ACME"}, {2, "002 ZETA"})
        ' The decimal numbers double as subrubro codes, and 12.05 is the one that article A1 uses.
        Escribir(carpeta, "RUBROS", {"NUMERO:N:6:2", "DESCRIP:C:30"}, {12D, "HERRAMIENTAS"}, {12.05D, "MARTILLOS"}, {13.01D, "TORNILLOS"})
        ' Article A2 points to GRUPO 99 and SUBRUBRO 99.99, neither of which exists in GRUPOS or
        ' RUBROS. PROVEEDOR of A1 joins the two 5-character supplier codes.
        Escribir(carpeta, "ARTICULO", {"CODIGO:C:15", "DESCRIP:C:40", "CODMARCA:N:4:0", "MARCA:C:20", "GRUPO:N:4:0", "SUBRUBRO:N:6:2", "DESCRIP2:C:60",
                 "MONEDA:C:1", "IVA:N:1:0", "PRECIO:N:12:4", "COSTO:N:12:4", "PRECIOOF:N:12:2", "FECHAOF:D", "CODIGOPRO:C:20", "CODPROV:C:5",
                 "BONICO1:N:6:2", "BONICO2:N:6:2", "BONICO3:N:6:2", "BONICO4:N:6:2", "BONICO5:N:6:2", "BONVOLC1:N:6:2", "BONVOLC2:N:6:2", "BONVOLC3:N:6:2",
                 "BONVOLP1:N:6:2", "BONVOLP2:N:6:2", "BONVOLP3:N:6:2", "FECHACOSTO:D", "DEUDA:N:12:2", "COSTOLISTA:N:12:4", "PROVEEDOR:C:20"},
                 {"A1", "MARTILLO Ð", 1, "ACME", 1, 12.05D, "DE CARPINTERO", "P", 2, 100.5D, 50.25D, 1, Nothing, "M-1", "P0001",
                  5, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, 2, Nothing, Nothing, #3/1/2020#, 0, 60, "P0001P0002"},
                 {"A2", "TORNILLO", 2, "ZETA", 99, 99.99D, Nothing, "D", 1, 10, 5, Nothing, Nothing, "T-2", "P0002",
                  Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 7, "P0002"})
        ' Article A1 has stock in two deposits and A2 in one, which gives the 3 rows that
        ' CargaTest expects.
        Escribir(carpeta, "ARTNIV2", {"CODIGO:C:15", "DEPOSITO:N:2:0", "OPTIMO:N:10:2", "MAXIMO:N:10:2", "STKCAN_01:N:10:2"},
                 {"A1", 1, 10, 20, 5}, {"A1", 2, 1, 2, 3}, {"A2", 1, Nothing, Nothing, 4})
        Escribir(carpeta, "LOCALIDA", {"COPOSTAL:N:4:0", "LOCALIDAD:C:30", "PROVINCIA:C:20"}, {2000, "ROSARIO", "SANTA FE"}, {5000, "CORDOBA", "CORDOBA"})
        ' Only C1 has an OBSERV memo, so CLIENTES.DBT holds one memo block.
        Escribir(carpeta, "CLIENTES", {"CODIGO:C:6", "NOMBRE:C:40", "DIRECCION:C:40", "TELEFONO:C:20", "NOMBREFANT:C:40", "CELULAR:C:20", "EMAIL:C:40",
                 "CODPOS:C:8", "TIPOIVA:C:1", "IVA:C:13", "OBSERV:M"},
                 {"C1", "PEREZ JUAN", "CALLE 1", "341-111", "JP", "", "jp@correo.com", "2000", "I", "20-11111111-2", "cliente antiguo"},
                 {"C2", "GOMEZ ANA", "CALLE 2", "", "", "15-222", "", "3.000", "C", "11.111.111", Nothing})
        ' The second supplier has CODPOS 0 and no memo.
        Escribir(carpeta, "PROVEDOR", {"CODIGO:C:5", "NOMBRE:C:40", "DIRECCION:C:40", "CODPOS:N:4:0", "TELEFONO:C:20", "CELULAR:C:20", "EMAIL:C:40",
                 "FAX:C:20", "TIPOIVA:C:1", "IVA:C:14", "CONDICION:N:1:0", "OBSERV:M"},
                 {"P0001", "PROVEEDOR UNO", "RUTA 1", 2000, "341-1", "", "uno@prov.com", "", "I", "20111111112-", 1, "paga a 30 dias"},
                 {"P0002", "PROVEEDOR DOS", "RUTA 2", 0, "", "", "", "", "M", "0", 2, Nothing})
        ' CODPOS 3000 matches no LOCALIDA row; only 2000 and 5000 exist there.
        Escribir(carpeta, "TRANSPOR", {"NOMBRE:C:40", "DIRECCION:C:40", "CODPOS:N:4:0", "CUITRANSPO:C:13", "TELEFONO:C:20", "TIPOIVA:C:1"},
                 {"EXPRESO SUR", "RUTA 9", 2000, "30-11111111-8", "341-9", "I"}, {"FLETES NORTE", "RUTA 34", 3000, "", "", "E"})
    End Sub

End Module
