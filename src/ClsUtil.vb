Imports System
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports Libreria.XML.Facturacion.ModGeneral

Public Class ClsUtil

    Public strNombreServidor As String = ""
    Public LogoEmpresa As Byte()

    Public Function fstr_Encriptar(ByVal CadenaDescifrada As String) As String
        Dim myTripleDES As TripleDESCryptoServiceProvider
        Dim IVString As String = ""
        Dim KeyString As String = "<CLAVE_CIFRADO>"
        Dim msEncrypt As Byte()
        Dim msto As MemoryStream
        Dim csto As CryptoStream
        Dim Result As String
        myTripleDES = New TripleDESCryptoServiceProvider
        Try
            ' The text is encoded as UTF-16 (Encoding.Unicode), so fstr_Desencriptar must decode
            ' with the same encoding to get the original string back.
            msEncrypt = Encoding.Unicode.GetBytes(CadenaDescifrada)
            ' The key and IV are derived on every call from fixed strings through TruncateHash,
            ' and fstr_Desencriptar derives them the same way, so the two methods stay compatible
            ' only while both strings and sizes match.
            myTripleDES.Key = TruncateHash(KeyString, (myTripleDES.KeySize \ 8))
            myTripleDES.IV = TruncateHash(IVString, (myTripleDES.BlockSize \ 8))
            msto = New MemoryStream
            csto = New CryptoStream(msto, myTripleDES.CreateEncryptor, CryptoStreamMode.Write)
            csto.Write(msEncrypt, 0, msEncrypt.Length)
            ' FlushFinalBlock pads and writes the last block; without it the final bytes would
            ' never reach msto and the output could not be decrypted.
            csto.FlushFinalBlock()
            ' Base64 turns the ciphertext into text that fits in a string field. On any exception
            ' the caller gets Nothing rather than an exception.
            Result = Convert.ToBase64String(msto.ToArray())
            Log.Info("Se termino de encriptar la cadena especificada")
            Return Result
        Catch Ex As Exception
            Call Log.Error("Error al encriptar la cadena especificada. Catch: " & Ex.Message.ToString, 0, "", "", "", Ex)
            Return Nothing
        End Try

    End Function

    Public Function DesencriptarDatos_DataSet(ByRef dt As DataSet) As Boolean
        Dim ContTablas As Integer
        Dim ContCampos As Integer
        Dim strValorDesencriptado As String
        If Not dt Is Nothing Then
            If dt.Tables.Count >= 1 Then
                For ContTablas = 0 To dt.Tables.Count - 1 Step 1
                    If Not dt.Tables(ContTablas) Is Nothing Then
                        If dt.Tables(ContTablas).Rows.Count >= 1 Then
                            For ContCampos = 0 To dt.Tables(ContTablas).Columns.Count - 1 Step 1
                                ' A Nothing result means decryption threw, so the method stops
                                ' with False; fields already replaced in earlier tables or columns
                                ' stay decrypted. Only row 0 of each table is processed.
                                If fstr_Desencriptar(dt.Tables(ContTablas).Rows(0).Item(ContCampos).ToString) Is Nothing Then Return False
                                strValorDesencriptado = fstr_Desencriptar(dt.Tables(ContTablas).Rows(0).Item(ContCampos).ToString)
                                dt.Tables(ContTablas).Rows(0).Item(ContCampos) = strValorDesencriptado
                            Next
                        End If
                    End If
                Next
                ' True is returned even when every table was empty or Nothing, because the check
                ' at this level is only that the DataSet has at least one table.
                Return True
            End If
        End If
        Return False
    End Function

    ' ESTE PROCESO RECIBE EL KEYCODE DEL EVENTO KeyPress Y REGRESA FALSE SI EL CARACTER ES UNA LETRA, NÚMERO, ENIE O RETROCESO, TRUE EN CUALQUIER OTRO CASO
    Public Function NumerosLetras(ByVal KCode As Short) As Boolean
        Select Case KCode
            ' 48-57 are digits, 65-90 and 97-122 are ASCII letters, and 8 is backspace. 241/209
            ' are ñ/Ñ in Latin-1, while 164/165 are the same letters in the old DOS code page.
            Case 48 To 57, 65 To 90, 97 To 122, 8, 164, 165, 241, 209 : Return False
            Case Else : Return True
        End Select
    End Function


    Public Sub EliminarTodosArchivos(ByVal strDirectorio As String)
        Dim strFile As String
        Try
            If Directory.Exists(strDirectorio) Then
                ' Only files directly in the folder are deleted; subfolders are untouched. An
                ' exception on one file ends the loop, leaving the remaining files in place.
                For Each strFile In My.Computer.FileSystem.GetFiles(strDirectorio)
                    File.Delete(strFile)
                Next
            End If
        Catch ex As Exception
            Call Log.Error("Error al tratar de eliminar archivos. Catch: " & ex.Message.ToString, 0, "", "", "", ex)
        End Try


    End Sub


    Public Sub EliminarArchivo(ByVal strFile As String)
        Try
            ' A path that does not exist is skipped silently rather than logged.
            If File.Exists(strFile) Then
                File.Delete(strFile)
            End If
        Catch ex As Exception
            Call Log.Error("EError al tratar de eliminar archivos. Catch: " & ex.Message.ToString, 0, "", "", "", ex)
        End Try
    End Sub

    Public Sub CrearArchivo(ByVal strPath As String, ByVal strFile As String)
        Try
            ' This StreamWriter constructor overwrites any existing file, and WriteLine adds a
            ' line break after the content.
            Using Writter As New System.IO.StreamWriter(strPath)
                Writter.WriteLine(strFile)
                Writter.Flush()
            End Using
        Catch ex As Exception
            Call Log.Error("EError al tratar de crear archivos. Catch: " & ex.Message.ToString, 0, "", "", "", ex)
        End Try
    End Sub

    Private Function TruncateHash(ByVal key As String, _
    ByVal length As Integer) As Byte()

        Dim sha1 As New SHA1CryptoServiceProvider

        ' Hash the key.
        Dim keyBytes() As Byte _
            = System.Text.Encoding.Unicode.GetBytes(key)
        ' SHA1 always yields 20 bytes, whatever the length of the input string.
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash.
        ReDim Preserve hash(length - 1)
        ' For TripleDES the 192-bit key needs 24 bytes, so ReDim Preserve pads the 20-byte hash
        ' with four zero bytes. The 64-bit block needs 8 bytes, so the hash is cut to its first 8.
        Return hash

    End Function

    ' DEVUELVE EL TEXTO DE LA PRIMERA ENTRADA DEL ZIP EN BASE64 (EL CDR DE SUNAT)
    Public Function DescomprimirXML(ByVal CadenaCifrada As String) As String
        Try
            ' Invalid Base64, data that is not a zip, or an archive with no entries all throw and
            ' end in the catch, which returns Nothing.
            Using zipCdr As New Compression.ZipArchive(New MemoryStream(Convert.FromBase64String(CadenaCifrada)))
                Using srEntrada As New StreamReader(zipCdr.Entries(0).Open())
                    Return srEntrada.ReadToEnd()
                End Using
            End Using
        Catch Ex As Exception
            Call Log.Error("Error al descomprimir el XML especificado. Catch: " & Ex.Message.ToString, 0, "", "", "", Ex)
            Return Nothing
        End Try
    End Function

    Public Function fstr_Desencriptar(ByVal CadenaCifrada As String) As String

        Dim myTripleDES As TripleDESCryptoServiceProvider
        Dim IVString As String = ""
        Dim KeyString As String = "<CLAVE_CIFRADO>"
        Dim clearBytes As Byte()
        Dim sto As MemoryStream
        Dim csto As CryptoStream
        Dim Cadena_Lectura As String

        myTripleDES = New TripleDESCryptoServiceProvider
        Try
            ' A value that is not Base64, such as a field that was never encrypted, throws here
            ' and makes the method return Nothing.
            clearBytes = Convert.FromBase64String(CadenaCifrada)
            sto = New MemoryStream
            myTripleDES.Key = TruncateHash(KeyString, (myTripleDES.KeySize \ 8))
            myTripleDES.IV = TruncateHash(IVString, (myTripleDES.BlockSize \ 8))
            csto = New CryptoStream(sto, myTripleDES.CreateDecryptor(), CryptoStreamMode.Write)
            csto.Write(clearBytes, 0, clearBytes.Length)
            ' A wrong key or corrupted ciphertext usually fails the padding check here, so the
            ' error surfaces at this call rather than at Write.
            csto.FlushFinalBlock()
            Cadena_Lectura = Encoding.Unicode.GetString(sto.ToArray())
            Return Cadena_Lectura
        Catch Ex As Exception
            Call Log.Error("Error al desencriptar la cadena especificada. Catch: " & Ex.Message.ToString, 0, "", "", "", Ex)
            Return Nothing
        End Try

    End Function

End Class
