' Stand-in (stubs/) de dbview.exe de DBF Viewer 2000, para la única llamada del programa:
'   dbview.exe "<origen>" /EXPORT:"<destino>" /COLUMNS:a,b,...
' Exporta a otra tabla dBASE las columnas pedidas de cada registro del origen, que debe tenerlas todas.
' Como un visor que tiene abierto su origen, no escribe sobre el archivo que lee: la respuesta a eso es
' un mensaje en stderr, código de salida 1 y el archivo intacto.
Imports System.Data.OleDb
Imports System.IO

Module dbview

    Function Main(ByVal args() As String) As Integer
        Try
            Dim origen As String = args(0)
            Dim destino As String = args.First(Function(a) a.StartsWith("/EXPORT:", StringComparison.OrdinalIgnoreCase)).Substring(8).Trim(""""c)
            Dim columnas() As String = args.First(Function(a) a.StartsWith("/COLUMNS:", StringComparison.OrdinalIgnoreCase)).Substring(9).Split(","c)
            Dim tabla As New TablaDbf(origen)
            For Each columna In columnas
                If tabla.Buscar(columna.Trim) Is Nothing Then Throw New InvalidDataException("La tabla no tiene la columna " & columna.Trim & ".")
            Next
            If String.Equals(Path.GetFullPath(origen), Path.GetFullPath(destino), StringComparison.OrdinalIgnoreCase) Then
                Throw New IOException("No se puede exportar sobre el archivo abierto: " & destino)
            End If
            ' Encabezado y descriptores de las columnas pedidas, tal como están en el origen; luego cada
            ' registro (con su marca de borrado) con solo esos campos.
            Dim datos() As Byte = File.ReadAllBytes(origen)
            Dim pedidos = columnas.Select(Function(c) tabla.Buscar(c.Trim)).ToList
            Dim registros As Integer = BitConverter.ToInt32(datos, 4)
            Dim inicio As Integer = BitConverter.ToUInt16(datos, 8)
            Dim largo As Integer = BitConverter.ToUInt16(datos, 10)
            Using salida As New BinaryWriter(File.Create(destino))
                salida.Write(CByte(&H3))
                salida.Write(datos, 1, 7)
                salida.Write(CUShort(32 + 32 * pedidos.Count + 1))
                salida.Write(CUShort(1 + pedidos.Sum(Function(c) c.Largo)))
                salida.Write(datos, 12, 20)
                For Each campo In pedidos
                    salida.Write(datos, 32 + 32 * tabla.Campos.IndexOf(campo), 32)
                Next
                salida.Write(CByte(&HD))
                For r As Integer = 0 To registros - 1
                    salida.Write(datos(inicio + r * largo))
                    For Each campo In pedidos
                        salida.Write(datos, inicio + r * largo + campo.Desde, campo.Largo)
                    Next
                Next
                salida.Write(CByte(&H1A))
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("dbview: " & ex.Message)
            Return 1
        End Try
    End Function

End Module
