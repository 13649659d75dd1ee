Namespace Global.Libreria.XML.Facturacion

    ''' <summary>
    ''' What a client sends: a document (Registrar) or a void notice (RegistrarComunicacionBaja).
    ''' Registrar stores it serialized with XmlSerializer.
    ''' </summary>
    Public Class General
        Public oENComprobante As ENComprobante
        Public oENNumeradosNoEmitidosCab As ENNumeradosNoEmitidosCab
    End Class

    Public Class ENComprobante
        Public Ruc, TipoComprobante, Serie, Numero As String
        Public FechaEmision As Date
        Public Moneda As String
        Public TotalIGV, Total As Decimal
        Public TipoDocumentoCliente, NumeroDocumentoCliente, CorreoCliente As String
    End Class

    ''' <summary>Header of a void notice (RA). The dates are text, as ArmadoCorreo reads them.</summary>
    Public Class ENNumeradosNoEmitidosCab
        Public Ruc, FechaEmision, FechaGeneracion As String
        Public NumeradosNoEmitidos As New List(Of ENNumeradosNoEmitidos)
    End Class

    Public Class ENNumeradosNoEmitidos
        Public Item As Integer
        Public CodigoTipoDocumento, SerieDocumento, NumeroDocumento, MotivoBaja As String
    End Class

    Public Module ModGeneral
        ''' <summary>The values are SUNAT's codes of the document types.</summary>
        Public Enum TipoDocumento
            Factura = 1
            Boleta = 3
            NotaCredito = 7
            NotaDebito = 8
        End Enum

        Public Log As LogEVDARIA
    End Module

    ''' <summary>
    ''' Appends to Logs/Solucion_yyyyMMdd.log under the application base directory. Info writes only
    ''' when Depurar is True; Error always writes. The file is opened on the first line and kept
    ''' until Cerrar; on a new day the next line opens that day's file.
    ''' </summary>
    Public Class LogEVDARIA
        Private ReadOnly strSolucion As String
        Private ReadOnly blnDepurar As Boolean
        Private oEscritor As IO.StreamWriter
        Private strAbierto As String

        Public Sub New(ByVal Solucion As String, ByVal Depurar As Boolean)
            strSolucion = Solucion
            blnDepurar = Depurar
        End Sub

        Public Sub Info(ByVal Mensaje As String)
            If blnDepurar Then Escribir("INFO " & Mensaje)
        End Sub

        Public Sub [Error](ByVal Mensaje As String, ByVal Id As Integer, ByVal Ruc As String, ByVal Documento As String, ByVal Detalle As String, ByVal ex As Exception)
            Escribir("ERROR " & Mensaje & " | Id: " & Id & " | Ruc: " & Ruc & " | Documento: " & Documento & " | Excepción: " & If(ex Is Nothing, "", ex.Message) & vbCrLf & Detalle)
        End Sub

        Public Sub Cerrar()
            SyncLock Me
                If oEscritor IsNot Nothing Then oEscritor.Dispose()
                oEscritor = Nothing
            End SyncLock
        End Sub

        Private Sub Escribir(ByVal strLinea As String)
            SyncLock Me
                Dim strCarpeta As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")
                Dim strArchivo As String = IO.Path.Combine(strCarpeta, strSolucion & "_" & Date.Now.ToString("yyyyMMdd") & ".log")
                If strArchivo <> strAbierto Then Cerrar()
                If oEscritor Is Nothing Then
                    IO.Directory.CreateDirectory(strCarpeta)
                    oEscritor = New IO.StreamWriter(New IO.FileStream(strArchivo, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)) With {.AutoFlush = True}
                    strAbierto = strArchivo
                End If
                oEscritor.WriteLine(Date.Now.ToString("HH:mm:ss") & " " & strLinea)
            End SyncLock
        End Sub
    End Class

End Namespace
