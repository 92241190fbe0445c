' Stand-in (stubs/) de dbview.exe de DBF Viewer 2000, para la única llamada del programa:
'   dbview.exe "<origen>" /EXPORT:"<destino>" /COLUMNS:a,b,...
' Controla que el origen sea una tabla dBASE con cada columna pedida. Como un visor que tiene abierto
' su origen, no escribe sobre el archivo que lee: el programa siempre pide eso, y la respuesta es un
' mensaje en stderr, código de salida 1 y el archivo intacto.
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
            Throw New NotSupportedException("Este dbview solo controla la exportación que pide el programa.")
        Catch ex As Exception
            Console.Error.WriteLine("dbview: " & ex.Message)
            Return 1
        End Try
    End Function

End Module
