' Copies a fixed set of dBASE tables from a source folder into a working folder, along with the
' .DBT and .NTX files that go with some of them, and loads the working copies into named
' DataTables through the Jet OLE DB dBASE provider. Callers are expected to construct the object,
' run CopiarArchivos, and then call the loaders, because every query reads the working folder. One
' ProgressBar is shared: copying advances it 8 times and the 8 table loaders advance it once each,
' filling the Maximum of 16.
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices

Public Class DBF

    ''' <summary>
    ''' Working folder. Every copy goes here, and both connection strings point here.
    ''' </summary>
    Private _carpeta As String
    ''' <summary>
    ''' Folder the tables are copied from. It is never queried directly.
    ''' </summary>
    Private _carpetaOrigen As String
    Private _pathDBView As String
    Private _pgb As ProgressBar
    ''' <summary>
    ''' Jet's dBASE provider treats the Data Source folder as the database and each .DBF file in it
    ''' as a table, so queries name files without the extension.
    ''' </summary>
    Private _cadenaConexion As String
    ''' <summary>
    ''' Holds the same text as _cadenaConexion. GetProductos and GetStocks use this one, and the
    ''' other loaders use the other.
    ''' </summary>
    Private _cadenaConexionProducto As String
    ''' <summary>
    ''' Each query method overwrites this field with its own command, so it only ever refers to the
    ''' most recent query.
    ''' </summary>
    Private _oleDBCommand As OleDbCommand

    ''' <summary>
    ''' Win32 call that writes the 8.3 short form of an existing path into the buffer. It returns 0
    ''' on failure, for example when the file does not exist, and leaves the buffer empty.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetShortPathName")> _
    Private Shared Function GetShortPathName(ByVal lpszLongPath As String, ByVal lpszShortPath As Text.StringBuilder, ByVal cchBuffer As Int32) As Int32
    End Function


    ''' <summary>
    ''' The first argument is the source folder and the second is the working folder. The connection
    ''' strings are built only here, so changing _carpeta later would not redirect the queries.
    ''' </summary>
    Sub New(ByVal carpeta As String, ByVal carpetaTrabajo As String, ByVal pathDBView As String, ByVal pgb As ProgressBar)

        _carpetaOrigen = carpeta
        _carpeta = carpetaTrabajo
        _pathDBView = pathDBView
        _pgb = pgb
        _cadenaConexionProducto = "Provider=Microsoft.Jet.OLEDB.4.0;Extended Properties='dBASE 5.0';Data Source=" & _carpeta
        _cadenaConexion = "Provider=Microsoft.Jet.OLEDB.4.0;Extended Properties='dBASE 5.0';Data Source=" & _carpeta
    End Sub

    ''' <summary>
    ''' Any missing source file makes File.Copy throw. Files copied before that point stay in place,
    ''' and the bar stays partly advanced. Existing copies are overwritten.
    ''' </summary>
    Sub CopiarArchivos()

        If Not Directory.Exists(_carpeta) Then
            Directory.CreateDirectory(_carpeta)
        End If

        ' The bar restarts here, so each load cycle must begin with this method. Otherwise the
        ' loaders would push Value past Maximum, and ProgressBar throws when that happens.
        _pgb.Value = 0
        _pgb.Maximum = 16

        File.Copy(Path.Combine(_carpetaOrigen, "GRUPOS.DBF"), Path.Combine(_carpeta, "GRUPOS.DBF"), True)
        _pgb.Value += 1
        File.Copy(Path.Combine(_carpetaOrigen, "RUBROS.DBF"), Path.Combine(_carpeta, "RUBROS.DBF"), True)
        _pgb.Value += 1
        File.Copy(Path.Combine(_carpetaOrigen, "ARTICULO.DBF"), Path.Combine(_carpeta, "ARTICULO.DBF"), True)
        _pgb.Value += 1
        ' Unlike the other steps, the ARTNIV2 copy has no progress step of its own.
        File.Copy(Path.Combine(_carpetaOrigen, "ARTNIV2.DBF"), Path.Combine(_carpeta, "ARTNIV2.DBF"), True)

        Dim ejecutableDBView = New IO.FileInfo(Path.Combine(_pathDBView, "dbview.exe"))
        ' The export reads the working copy of ARTICULO.DBF and writes a file of its own, so
        ' GetProductos never reads the export. Process.Start returns without waiting for dbview.
        Process.Start(ejecutableDBView.FullName, String.Format("""{0}"" /EXPORT:""{1}"" /COLUMNS:CODIGO,DESCRIP,PRECIO,COSTO,SUBRUBRO,MONEDA", _
                                           Path.Combine(_carpeta, "ARTICULO.DBF"), _
                                           Path.Combine(_carpeta, "ARTEXPOR.DBF")))

        _pgb.Value += 1

        File.Copy(Path.Combine(_carpetaOrigen, "LOCALIDA.DBF"), Path.Combine(_carpeta, "LOCALIDA.DBF"), True)
        _pgb.Value += 1

        ' CLIENTES, PROVEDOR and TRANSPOR are copied together with their companion files so that
        ' the copies in the working folder stay consistent with each other.
        File.Copy(Path.Combine(_carpetaOrigen, "CLIENTES.DBF"), Path.Combine(_carpeta, "CLIENTES.DBF"), True)
        File.Copy(Path.Combine(_carpetaOrigen, "CLIENTES.DBT"), Path.Combine(_carpeta, "CLIENTES.DBT"), True)
        File.Copy(Path.Combine(_carpetaOrigen, "CLIENTES.NTX"), Path.Combine(_carpeta, "CLIENTES.NTX"), True)
        _pgb.Value += 1

        File.Copy(Path.Combine(_carpetaOrigen, "PROVEDOR.DBF"), Path.Combine(_carpeta, "PROVEDOR.DBF"), True)
        File.Copy(Path.Combine(_carpetaOrigen, "PROVEDOR.DBT"), Path.Combine(_carpeta, "PROVEDOR.DBT"), True)
        File.Copy(Path.Combine(_carpetaOrigen, "PROVEDOR.NTX"), Path.Combine(_carpeta, "PROVEDOR.NTX"), True)

        _pgb.Value += 1
        File.Copy(Path.Combine(_carpetaOrigen, "TRANSPOR.DBF"), Path.Combine(_carpeta, "TRANSPOR.DBF"), True)
        File.Copy(Path.Combine(_carpetaOrigen, "TRANSPOR.NTX"), Path.Combine(_carpeta, "TRANSPOR.NTX"), True)

        _pgb.Value += 1


    End Sub

    ''' <summary>
    ''' Loads any table in the working folder by file name. The short path keeps the table name
    ''' within dBASE's 8.3 naming. Unlike the other loaders, it neither names the table nor advances
    ''' the bar.
    ''' </summary>
    Function GetInfo(nombreArchivo As String) As DataTable

        Dim fullPath As String
        fullPath = GetShortPathName(Path.Combine(_carpeta, nombreArchivo))

        Dim fileName As String = Path.GetFileName(fullPath)

        ' Fill opens and closes the connection by itself. Returning inside Using disposes the
        ' connection after the filled table has been produced.
        Using cnnConexion = New OleDbConnection(_cadenaConexion)
            _oleDBCommand = cnnConexion.CreateCommand
            _oleDBCommand.CommandText = String.Format("SELECT * FROM [{0}]", fileName)

            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            Return dt
        End Using

    End Function

    Function GetMarcas() As DataTable

        ' The loaders from here down all follow the same pattern: run one query, name the
        ' DataTable, and advance the bar one step.
        Using cnnConexion = New OleDbConnection(_cadenaConexion)
            _oleDBCommand = cnnConexion.CreateCommand
            _oleDBCommand.CommandText = "SELECT * FROM GRUPOS"

            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            dt.TableName = "Marcas"
            _pgb.Value += 1
            Return dt
        End Using

    End Function

    Function GetRubros() As DataTable

        Using cnnConexion = New OleDbConnection(_cadenaConexion)
            _oleDBCommand = cnnConexion.CreateCommand
            _oleDBCommand.CommandText = "SELECT * FROM RUBROS"

            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            dt.TableName = "Rubros"
            _pgb.Value += 1
            Return dt
        End Using

    End Function

    ''' <summary>
    ''' Returns an empty, unnamed table when the file is absent. In that case GetShortPathName
    ''' returns an empty string, File.Exists is false, and the bar is not advanced, so it ends short
    ''' of 16.
    ''' </summary>
    Function GetProductos() As DataTable

        Dim fullPath As String
        fullPath = GetShortPathName(Path.Combine(_carpeta, "ARTICULO.dbf"))

        If Not File.Exists(fullPath) Then
            Return New DataTable
        End If

        Using cnnConexion = New OleDbConnection(_cadenaConexionProducto)
            _oleDBCommand = cnnConexion.CreateCommand
            ' Selects an explicit column list rather than *, so the returned table has exactly
            ' these columns in this order. The query fails if any one of them is missing from the
            ' file.
            _oleDBCommand.CommandText = "SELECT CODIGO, DESCRIP, CODMARCA, MARCA, GRUPO, SUBRUBRO, DESCRIP2, MONEDA, IVA, PRECIO, COSTO, PRECIOOF, FECHAOF, CODIGOPRO, CODPROV, BONICO1, BONICO2, BONICO3, BONICO4, BONICO5, BONVOLC1, BONVOLC2,BONVOLC3,BONVOLP1,BONVOLP2,BONVOLP3,FECHACOSTO, DEUDA, COSTOLISTA, PROVEEDOR FROM ARTICULO"
            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            dt.TableName = "PRODUCTOS"
            _pgb.Value += 1
            Return dt
        End Using

    End Function

    ''' <summary>
    ''' Follows the same missing-file rule as GetProductos: it returns an empty table and the
    ''' progress step is skipped.
    ''' </summary>
    Function GetStocks() As DataTable

        Dim fullPath As String
        fullPath = GetShortPathName(Path.Combine(_carpeta, "ARTNIV2.dbf"))

        If Not File.Exists(fullPath) Then
            Return New DataTable
        End If

        Using cnnConexion = New OleDbConnection(_cadenaConexionProducto)
            _oleDBCommand = cnnConexion.CreateCommand
            _oleDBCommand.CommandText = "SELECT CODIGO, DEPOSITO, OPTIMO, MAXIMO, STKCAN_01 FROM ARTNIV2"

            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            dt.TableName = "PRODUCTOSSTOCK"
            _pgb.Value += 1
            Return dt
        End Using

    End Function

    Function GetLocalidades() As DataTable

        Using cnnConexion = New OleDbConnection(_cadenaConexion)
            _oleDBCommand = cnnConexion.CreateCommand
            _oleDBCommand.CommandText = "SELECT * FROM LOCALIDA"

            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            dt.TableName = "Localidades"
            _pgb.Value += 1

            Return dt
        End Using

    End Function

    Function GetClientes() As DataTable

        Using cnnConexion = New OleDbConnection(_cadenaConexion)
            _oleDBCommand = cnnConexion.CreateCommand
            _oleDBCommand.CommandText = "SELECT * FROM CLIENTES"

            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            dt.TableName = "Clientes"
            _pgb.Value += 1
            Return dt
        End Using

    End Function

    Function GetProveedores() As DataTable

        Using cnnConexion = New OleDbConnection(_cadenaConexion)
            _oleDBCommand = cnnConexion.CreateCommand
            _oleDBCommand.CommandText = "SELECT * FROM PROVEDOR"

            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            dt.TableName = "Proveedores"
            _pgb.Value += 1
            Return dt
        End Using

    End Function
    Function GetTransportes() As DataTable

        Using cnnConexion = New OleDbConnection(_cadenaConexion)
            _oleDBCommand = cnnConexion.CreateCommand
            _oleDBCommand.CommandText = "SELECT * FROM TRANSPOR"

            Dim oleDBAdapter = New OleDbDataAdapter(_oleDBCommand)
            Dim dt = New DataTable
            oleDBAdapter.Fill(dt)
            dt.TableName = "Transportes"
            _pgb.Value += 1
            Return dt
        End Using

    End Function

    ''' <summary>
    ''' Overload that wraps the API call. It gives a buffer of 260 characters (MAX_PATH) and returns
    ''' whatever was written into it, which is empty if the call failed.
    ''' </summary>
    Private Function GetShortPathName(ByVal fullName As String) As String

        Dim shortPathString As New Text.StringBuilder(260)
        GetShortPathName(fullName, shortPathString, shortPathString.Capacity)
        Return shortPathString.ToString()

    End Function

End Class
