''' <summary>
''' Builds an HTML text fragment that lists the field values of a business object, one labelled line
''' per field. Each function starts from an empty string and appends lines ending in "&lt;br&gt;"
''' plus a CRLF, indenting nested fields with runs of non-breaking spaces. A field equal to its
''' default value prints a ":Nothing" marker instead of its value. Any exception is caught and its
''' message is appended to the text built so far, so the caller always gets a string back, possibly
''' a partial one. The two functions share no state and can be called in any order.
''' </summary>
Public Class ArmadoCorreo

#Region "Enviar_ComunicacionBaja"

    ''' <summary>
    ''' Lists the header dates and then each entry of the not-issued list. Each entry is labelled
    ''' with its 1-based position and the list size, so the second of three entries reads "[2/3]".
    ''' </summary>
    Public Function ArmarCorreo_ComunicacionBaja(ByVal objGeneral As Libreria.XML.Facturacion.General, ByVal idcomprobante As Integer) As String
        Dim Cadena_Correo As String
        ' Stands in for both the value and its "<br>", so a missing field still ends its line.
        Dim STR_Nothing As String = ":Nothing<br>"
        Dim STR_Sangria As String = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"

        Cadena_Correo = ""

        Try
            Cadena_Correo = "Comprobante: Registrar Comunicación de Baja<br><br>" & vbCrLf

            Cadena_Correo = Cadena_Correo & "ENNumeradosNoEmitidosCab:<br>" & vbCrLf
            ' A value that IsDate does not accept, including Nothing, prints the marker instead of
            ' ToString, which keeps a null date from throwing here.
            If Not IsDate(objGeneral.oENNumeradosNoEmitidosCab.FechaEmision) Then Cadena_Correo = Cadena_Correo & STR_Sangria & ".FechaEmision:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & ".FechaEmision:" & objGeneral.oENNumeradosNoEmitidosCab.FechaEmision.ToString & "<br>" & vbCrLf
            If Not IsDate(objGeneral.oENNumeradosNoEmitidosCab.FechaGeneracion) Then Cadena_Correo = Cadena_Correo & STR_Sangria & ".FechaGeneracion:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & ".FechaGeneracion:" & objGeneral.oENNumeradosNoEmitidosCab.FechaGeneracion.ToString & "<br>" & vbCrLf

            ' If objGeneral, the header or the list is Nothing, reading Count throws, and the
            ' Catch block ends the output with the error message.
            For i As Integer = 0 To objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos.Count - 1
                ' A null entry gets a single "= Nothing" line and its fields are skipped, which
                ' avoids dereferencing it.
                If objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i) Is Nothing Then
                    Cadena_Correo = Cadena_Correo & STR_Sangria & "* oENNumeradosNoEmitidosCab.NumeradosNoEmitidos [" & (i + 1).ToString & "/" & objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos.Count & "] = Nothing<br>" & vbCrLf
                Else
                    Cadena_Correo = Cadena_Correo & STR_Sangria & "* oENNumeradosNoEmitidosCab.NumeradosNoEmitidos [" & (i + 1).ToString & "/" & objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos.Count & "]:<br>" & vbCrLf
                    ' In VB, "= Nothing" compares against the type's default value. A numeric
                    ' field equal to 0, or a string field that is empty, prints ":Nothing" just as
                    ' a null would.
                    If objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).Item = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".Item:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".Item:" & objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).Item.ToString & "<br>" & vbCrLf
                    If objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).CodigoTipoDocumento = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".CodigoTipoDocumento:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".CodigoTipoDocumento:" & objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).CodigoTipoDocumento.ToString & "<br>" & vbCrLf
                    If objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).NumeroDocumento = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".NumeroDocumento:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".NumeroDocumento:" & objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).NumeroDocumento.ToString & "<br>" & vbCrLf
                    If objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).SerieDocumento = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".SerieDocumento:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".SerieDocumento:" & objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).SerieDocumento.ToString & "<br>" & vbCrLf
                    If objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).MotivoBaja = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".MotivoBaja:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & STR_Sangria & ".MotivoBaja:" & objGeneral.oENNumeradosNoEmitidosCab.NumeradosNoEmitidos(i).MotivoBaja.ToString & "<br>" & vbCrLf
                End If
            Next

            Cadena_Correo = Cadena_Correo & "____________________________________<br>" & vbCrLf
            ' Because idcomprobante is an Integer, "= Nothing" is true for 0, so an id of 0 prints
            ' as "IDResumenCliente [Nothing]".
            If idcomprobante = Nothing Then Cadena_Correo = Cadena_Correo & "IDResumenCliente [Nothing]<br>" & vbCrLf Else Cadena_Correo = Cadena_Correo & "IDResumenCliente [" & idcomprobante.ToString & "]<br>" & vbCrLf
            Cadena_Correo = Cadena_Correo & "____________________________________<br>" & vbCrLf

        Catch ex As Exception
            ' The message is appended after whatever lines were already built, with no trailing
            ' "<br>" or CRLF.
            Cadena_Correo = Cadena_Correo & "<br>Catch: " & ex.Message
        End Try

        Return Cadena_Correo
    End Function

#End Region

#Region "Peticion"

    ''' <summary>
    ''' Uses the same pattern for a single flat object. If oENPeticion is Nothing, the first
    ''' property access throws, and the result is the "oENPeticion:" header followed by the catch
    ''' message.
    ''' </summary>
    Public Function ArmarCorreo_Peticion(ByVal oENPeticion As DLL_EntidadNegocio.ENPeticion) As String
        Dim Cadena_Correo As String
        Dim STR_Nothing As String = ":Nothing<br>"
        Dim STR_Sangria As String = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"

        Cadena_Correo = ""

        Try
            Cadena_Correo = Cadena_Correo & "oENPeticion:<br>" & vbCrLf

            ' As above, "= Nothing" matches each property's default value, so a 0 or an empty
            ' string prints the ":Nothing" marker.
            If oENPeticion.Ruc = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & ".Ruc:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & ".Ruc:" & oENPeticion.Ruc.ToString & "<br>" & vbCrLf
            If oENPeticion.TipoComprobante = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & ".TipoComprobante:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & ".TipoComprobante:" & oENPeticion.TipoComprobante.ToString & "<br>" & vbCrLf
            If oENPeticion.Serie = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & ".Serie:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & ".Serie:" & oENPeticion.Serie.ToString & "<br>" & vbCrLf
            If oENPeticion.Numero = Nothing Then Cadena_Correo = Cadena_Correo & STR_Sangria & ".Numero:" & STR_Nothing & vbCrLf Else Cadena_Correo = Cadena_Correo & STR_Sangria & ".Numero:" & oENPeticion.Numero.ToString & "<br>" & vbCrLf

            Cadena_Correo = Cadena_Correo & "____________________________________<br>" & vbCrLf

        Catch ex As Exception
            Cadena_Correo = Cadena_Correo & "<br>Catch: " & ex.Message
        End Try

        Return Cadena_Correo
    End Function

#End Region

End Class
