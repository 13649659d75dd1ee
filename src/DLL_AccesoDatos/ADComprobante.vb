Namespace DLL_AccesoDatos

    Public Class ENxmlFACT
        Public RutaXml As String
    End Class

    ''' <summary>
    ''' PostgreSQL access. CargarClase reads the encrypted configuration and keeps the connection for
    ''' the class; Consultar runs one statement with its values as parameters @p0, @p1...
    ''' </summary>
    Public Class ADComprobante

        ''' <summary>The key of a document in comprobante c: @p0 ruc, @p1 tipo, @p2 serie, @p3 numero.</summary>
        Public Const SqlClave As String = " WHERE c.ruc = @p0 AND c.tipocomprobante = @p1 AND c.serie = @p2 AND c.numero = @p3"

        Private Shared strConexion As String

        Public Shared Function CargarClase(ByVal objAcceso As ENxmlFACT, ByRef Cadena As String) As Boolean
            Try
                Dim dsConfiguracion As New DataSet
                dsConfiguracion.ReadXml(objAcceso.RutaXml)
                If Not New ClsUtil().DesencriptarDatos_DataSet(dsConfiguracion) Then
                    Cadena = "Los datos de " & objAcceso.RutaXml & " no se pudieron desencriptar"
                    Return False
                End If
                Dim oFila As DataRow = dsConfiguracion.Tables(0).Rows(0)
                strConexion = New NpgsqlConnectionStringBuilder With {.Host = oFila("Servidor"), .Database = oFila("BaseDatos"), .Username = oFila("Usuario"), .Password = oFila("Clave")}.ConnectionString
                Return True
            Catch ex As Exception
                Cadena = "No se pudo leer " & objAcceso.RutaXml & ": " & ex.Message
                Log.Error(Cadena, 0, "", "", "", ex)
                Return False
            End Try
        End Function

        ''' <summary>Runs one statement and returns its rows; loads the configuration of the site root on first use.</summary>
        Public Function Consultar(ByVal strSql As String, ByVal ParamArray Valores() As Object) As DataTable
            Dim Cadena As String = ""
            If strConexion Is Nothing AndAlso Not CargarClase(New ENxmlFACT With {.RutaXml = AppDomain.CurrentDomain.BaseDirectory & "ConfiguracionBD.xml"}, Cadena) Then Throw New Exception(Cadena)
            Using oConexion As New NpgsqlConnection(strConexion), oComando As New NpgsqlCommand(strSql, oConexion)
                For i As Integer = 0 To Valores.Length - 1
                    oComando.Parameters.AddWithValue("p" & i, If(Valores(i), DBNull.Value))
                Next
                Dim dtResultado As New DataTable
                Call New NpgsqlDataAdapter(oComando).Fill(dtResultado)
                Return dtResultado
            End Using
        End Function

    End Class

End Namespace
