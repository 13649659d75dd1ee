''' <summary>The configuration, the log, ClsUtil and ArmadoCorreo.</summary>
<TestFixture>
Public Class PruebasUtilitarios
    Private ReadOnly oUtil As New ClsUtil
    Private ReadOnly strBase As String = AppDomain.CurrentDomain.BaseDirectory

    <OneTimeSetUp>
    Public Sub Iniciar()
        ' Sets the shared module Log before any test, so code that writes through it has a logger
        ' that records errors but not Info lines.
        Log = New LogEVDARIA("PruebasUtilitarios", False)
    End Sub

    <Test>
    Public Sub Configuracion_SeCargaYFallaConMotivo()
        Dim Cadena As String = ""
        ' CargarClase reads the file at RutaXml and returns False, with a reason naming the file,
        ' when it cannot load it.
        Dim Cargar = Function(strArchivo As String) DLL_AccesoDatos.ADComprobante.CargarClase(New DLL_AccesoDatos.ENxmlFACT With {.RutaXml = strBase & strArchivo}, Cadena)
        Assert.IsTrue(Cargar("ConfiguracionBD.xml"))
        Assert.IsFalse(Cargar("NoExiste.xml"))
        StringAssert.Contains("NoExiste.xml", Cadena)
        ' Configuration values must be encrypted; plain text fails to decrypt and is refused with
        ' that reason.
        File.WriteAllText(strBase & "Mala.xml", "<Configuracion><BD><Servidor>texto plano</Servidor></BD></Configuracion>")
        Assert.IsFalse(Cargar("Mala.xml"))
        StringAssert.Contains("no se pudieron desencriptar", Cadena)
    End Sub

    <Test>
    Public Sub Log_ErrorSiempreInfoSoloAlDepurar()
        Dim strArchivo As String = strBase & "Logs/PruebaLog_" & Date.Now.ToString("yyyyMMdd") & ".log"
        ' Removes today's file first so its text comes only from this run, which both loggers
        ' below write to.
        oUtil.EliminarArchivo(strArchivo)
        ' With False only the Error line is written; with True both lines are. Cerrar releases the
        ' file between the passes.
        For Each blnDepurar As Boolean In {False, True}
            Dim oLog As New LogEVDARIA("PruebaLog", blnDepurar)
            oLog.Info("info " & blnDepurar)
            oLog.Error("falla registrada", 5, "20123456789", "F001-1", "detalle", New Exception("causa"))
            oLog.Cerrar()
        Next
        Dim strTexto As String = File.ReadAllText(strArchivo)
        StringAssert.Contains("falla registrada", strTexto)
        StringAssert.Contains("causa", strTexto)
        StringAssert.DoesNotContain("info False", strTexto)
        StringAssert.Contains("info True", strTexto)

        ' Another request keeps the shared log that one in progress writes to.
        Dim oEnUso As LogEVDARIA = Log
        ' A request with empty fields must not replace the shared Log already in use.
        Call New WSComprobante().ConsultarEstadoComprobante(New ENPeticionEstadoComprobante)
        Assert.AreSame(oEnUso, Log)
    End Sub

    <Test>
    Public Sub ClsUtil_CifradoTeclasArchivosYCdr()
        Assert.AreEqual("clave secreta", oUtil.fstr_Desencriptar(oUtil.fstr_Encriptar("clave secreta")))
        ' Text that is not base64 returns Nothing instead of throwing.
        Assert.IsNull(oUtil.fstr_Desencriptar("no es base64"))
        ' Of these three characters, only "#" gives True.
        Assert.AreEqual({False, False, True}, {oUtil.NumerosLetras(AscW("a")), oUtil.NumerosLetras(AscW("7")), oUtil.NumerosLetras(AscW("#"))})

        Dim strCarpeta As String = strBase & "Archivos/"
        Directory.CreateDirectory(strCarpeta)
        oUtil.CrearArchivo(strCarpeta & "a.txt", "hola")
        oUtil.CrearArchivo(strCarpeta & "b.txt", "chau")
        ' Trim allows for a line end added after the text.
        Assert.AreEqual("hola", File.ReadAllText(strCarpeta & "a.txt").Trim())
        oUtil.EliminarArchivo(strCarpeta & "a.txt")
        ' Only b.txt may remain, so the folder must not hold files from earlier runs.
        Assert.AreEqual({strCarpeta & "b.txt"}, Directory.GetFiles(strCarpeta))
        oUtil.EliminarTodosArchivos(strCarpeta)
        Assert.IsEmpty(Directory.GetFiles(strCarpeta))

        Assert.AreEqual("<CDR/>", oUtil.DescomprimirXML(Cdr("<CDR/>")))
    End Sub

    <Test>
    Public Sub ArmadoCorreo_ListaValoresYNothing()
        Dim strPeticion As String = New ArmadoCorreo().ArmarCorreo_Peticion(New ENPeticion With {.Ruc = "20123456789"})
        StringAssert.Contains(".Ruc:20123456789<br>", strPeticion)
        ' Each member is written as ".Name:value<br>", and an unset member appears as ":Nothing"
        ' after its name.
        StringAssert.Contains(".Numero::Nothing<br>", strPeticion)

        Dim oCabecera As New ENNumeradosNoEmitidosCab With {.FechaEmision = "2026-12-16"}
        oCabecera.NumeradosNoEmitidos.Add(New ENNumeradosNoEmitidos With {.Item = 1, .SerieDocumento = "F001"})
        Dim strBaja As String = New ArmadoCorreo().ArmarCorreo_ComunicacionBaja(New General With {.oENNumeradosNoEmitidosCab = oCabecera}, 0)
        ' "[1/1]" marks item 1 of a list of 1.
        For Each strParte As String In {".FechaEmision:2026-12-16", ".FechaGeneracion::Nothing", "[1/1]", ".SerieDocumento:F001", ".MotivoBaja::Nothing", "IDResumenCliente [Nothing]"}
            StringAssert.Contains(strParte, strBaja)
        Next
    End Sub

    ''' <summary>A base64 ZIP holding one XML, as SUNAT's CDR comes.</summary>
    Public Shared Function Cdr(ByVal strXml As String) As String
        ' The ZipArchive must be disposed before ToArray, because it writes the archive's central
        ' directory on dispose.
        Using msZip As New MemoryStream
            Using zipCdr As New Compression.ZipArchive(msZip, Compression.ZipArchiveMode.Create)
                Using swEntrada As New StreamWriter(zipCdr.CreateEntry("R-cdr.xml").Open())
                    swEntrada.Write(strXml)
                End Using
            End Using
            Return Convert.ToBase64String(msZip.ToArray())
        End Using
    End Function
End Class
