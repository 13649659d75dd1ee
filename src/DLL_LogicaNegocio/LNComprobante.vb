Namespace DLL_LogicaNegocio

    ''' <summary>The rules of what the clients send; each fault is one ENErrorComunicacion.</summary>
    Public Class LNComprobante
        ''' <summary>
        ''' Each instance has its own ADComprobante, but the connection string inside it is Shared,
        ''' so the configuration is loaded once for all of them.
        ''' </summary>
        Private ReadOnly oAD As New DLL_AccesoDatos.ADComprobante

        ''' <summary>True when mapeo lists the code for the company, so the raw SOAP request is kept.</summary>
        Public Function ValidarRegistroMapeo(ByVal codigo As String, ByVal oGeneral As General, ByVal oResumen As DLL_EntidadNegocio.ENResumen) As Boolean
            Try
                ' The RUC comes from the summary first, then from the comprobante, and otherwise
                ' from the void notice header. If oGeneral is Nothing and no summary is given, the
                ' exception is caught and the result is False.
                Dim strRuc As String
                If oResumen IsNot Nothing Then
                    strRuc = oResumen.RucEmpresa
                ElseIf oGeneral.oENComprobante IsNot Nothing Then
                    strRuc = oGeneral.oENComprobante.Ruc
                Else
                    strRuc = oGeneral.oENNumeradosNoEmitidosCab.Ruc
                End If
                ' The result is true only when a mapeo row pairs this code with this RUC.
                Return oAD.Consultar("SELECT 1 FROM mapeo WHERE codigo = @p0 AND ruc = @p1", codigo, strRuc).Rows.Count > 0
            Catch ex As Exception
                ' Any failure, including a database error, is logged and reported as False, so the
                ' raw request is simply not kept.
                Log.Error("Error al validar el mapeo " & codigo & ". Catch: " & ex.Message, 0, "", "", "", ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Every check runs, without stopping at the first fault. The result is read from the whole
        ''' list, so faults already in ListaError before the call also make it False.
        ''' </summary>
        Public Function ValidarComprobante(ByVal oComprobante As ENComprobante, ByVal ListaError As List(Of DLL_EntidadNegocio.ENErrorComunicacion)) As Boolean
            ' Like "###########" accepts exactly eleven digits. Nothing is treated as an empty
            ' string and fails, so a missing RUC gives 1001.
            Agregar(ListaError, Not oComprobante.Ruc Like "###########", "1001", "El RUC debe tener 11 dígitos")
            ' Len(Nothing) is 0, so a missing serie is reported as 1002.
            Agregar(ListaError, Len(oComprobante.Serie) <> 4, "1002", "La serie debe tener 4 caracteres")
            Agregar(ListaError, String.IsNullOrEmpty(oComprobante.Numero), "1003", "Falta el número del comprobante")
            ' An unset Date equals Nothing, which is the default Date value.
            Agregar(ListaError, oComprobante.FechaEmision = Nothing, "1004", "Falta la fecha de emisión")
            Agregar(ListaError, oComprobante.Total <= 0, "1005", "Falta el total del comprobante")
            Return ListaError.Count = 0
        End Function

        Public Function ValidarComunicacionBaja(ByVal oCabecera As ENNumeradosNoEmitidosCab, ByVal ListaError As List(Of DLL_EntidadNegocio.ENErrorComunicacion)) As Boolean
            Agregar(ListaError, Not oCabecera.Ruc Like "###########", "2001", "El RUC debe tener 11 dígitos")
            ' With zero items the loop below does not run, so 2002 is the only fault about the
            ' items.
            Agregar(ListaError, oCabecera.NumeradosNoEmitidos.Count = 0, "2002", "La comunicación de baja no tiene items")
            For Each oItem As ENNumeradosNoEmitidos In oCabecera.NumeradosNoEmitidos
                Dim strDocumento As String = oItem.CodigoTipoDocumento & " " & oItem.SerieDocumento & "-" & oItem.NumeroDocumento
                ' One query per item, keyed with the header's RUC and the item's type, series and
                ' number. An item not found adds 2003.
                Agregar(ListaError, oAD.Consultar("SELECT 1 FROM comprobante c" & DLL_AccesoDatos.ADComprobante.SqlClave, oCabecera.Ruc, oItem.CodigoTipoDocumento, oItem.SerieDocumento, oItem.NumeroDocumento).Rows.Count = 0, "2003", "El comprobante " & strDocumento & " no está registrado")
                Agregar(ListaError, String.IsNullOrEmpty(oItem.MotivoBaja), "2004", "Falta el motivo de baja del comprobante " & strDocumento)
            Next
            Return ListaError.Count = 0
        End Function

        ''' <summary>
        ''' Unlike the other validators, ValidarResumen stops at the first fault and returns it as
        ''' text in Cadena.
        ''' </summary>
        Public Function ValidarResumen(ByVal oResumen As DLL_EntidadNegocio.ENResumen, ByRef Cadena As String) As Boolean
            If Not oResumen.RucEmpresa Like "###########" Then
                Cadena = "El RUC debe tener 11 dígitos"
            ElseIf oResumen.Detalle.Count = 0 Then
                Cadena = "El resumen no tiene detalle"
            Else
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Adds a fault only when blnFalla is True, which keeps each check to one line.
        ''' </summary>
        Private Shared Sub Agregar(ByVal ListaError As List(Of DLL_EntidadNegocio.ENErrorComunicacion), ByVal blnFalla As Boolean, ByVal Codigo As String, ByVal Descripcion As String)
            If blnFalla Then ListaError.Add(New DLL_EntidadNegocio.ENErrorComunicacion With {.Codigo = Codigo, .Descripcion = Descripcion})
        End Sub

    End Class

End Namespace
