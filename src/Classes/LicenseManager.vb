Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text

Namespace Classes
Public Class LicenseManager
    ' Password fissa per la crittografia (in produzione dovrebbe essere più complessa)
    Private Const Password As String = "YOUR_LICENSE_PASSWORD"
    Private Const Salt As String = "YOUR_LICENSE_SALT"

    ''' <summary>
    ''' Ottiene il seriale della scheda madre
    ''' </summary>
    Public Function GetMotherboardSerial() As String
        Try
            Using searcher As New ManagementObjectSearcher("SELECT SerialNumber FROM Win32_BaseBoard")
                For Each obj In searcher.Get
                    Dim mo = CType(obj, ManagementObject)
                    Dim serial = mo("SerialNumber")?.ToString()
                    If Not String.IsNullOrEmpty(serial) AndAlso serial <> "To be filled by O.E.M." Then
                        Return serial
                    End If
                Next
            End Using
            Return "UNKNOWN"
        Catch ex As Exception
            Return "UNKNOWN"
        End Try
    End Function

    ''' <summary>
    ''' Genera un codice anonimo basato sui dati hardware
    ''' </summary>
    Public Function GenerateHardwareCode() As String
        Dim motherboardSerial As String = GetMotherboardSerial()

        ' Genera hash SHA256
        Using sha256 As SHA256 = SHA256.Create()
            Dim hashBytes As Byte() = sha256.ComputeHash(Encoding.UTF8.GetBytes(motherboardSerial))
            Dim hashString As String = BitConverter.ToString(hashBytes).Replace("-", "")

            ' Prende i primi 16 caratteri e li converte in maiuscolo
            Return hashString.Substring(0, Math.Min(16, hashString.Length)).ToUpper()
        End Using
    End Function

    ''' <summary>
    ''' Cripta il codice usando AES-256
    ''' </summary>
    Public Function EncryptCode(code As String) As String
        Try
            ' Deriva la chiave dal password usando PBKDF2
            Dim saltBytes As Byte() = Encoding.UTF8.GetBytes(Salt)
            Using pbkdf2 As New Rfc2898DeriveBytes(Password, saltBytes, 100000, HashAlgorithmName.SHA256)
                Dim keyBytes As Byte() = pbkdf2.GetBytes(32) ' 256 bit key

                ' Crea AES cipher
                Using aes As Aes = Aes.Create()
                    aes.Key = keyBytes
                    aes.Mode = CipherMode.CBC
                    aes.Padding = PaddingMode.PKCS7
                    aes.GenerateIV()

                    Using encryptor As ICryptoTransform = aes.CreateEncryptor()
                        Dim dataBytes As Byte() = Encoding.UTF8.GetBytes(code)
                        Dim encryptedBytes As Byte() = encryptor.TransformFinalBlock(dataBytes, 0, dataBytes.Length)

                        ' Combina IV + encrypted data
                        Dim result As Byte() = New Byte(aes.IV.Length + encryptedBytes.Length - 1) {}
                        Array.Copy(aes.IV, 0, result, 0, aes.IV.Length)
                        Array.Copy(encryptedBytes, 0, result, aes.IV.Length, encryptedBytes.Length)

                        Return Convert.ToBase64String(result)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception($"Errore durante la crittografia: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Pulisce e valida la stringa Base64 rimuovendo caratteri non validi
    ''' </summary>
    Private Function CleanBase64String(base64String As String) As String
        If String.IsNullOrEmpty(base64String) Then
            Throw New ArgumentException("La stringa Base64 è vuota o nulla")
        End If

        ' Rimuove spazi, nuove righe e caratteri non validi
        Dim cleaned As String = base64String.Trim().Replace(" ", "").Replace(vbCrLf, "").Replace(vbLf, "").Replace(vbCr, "").Replace(vbTab, "")

        ' Rimuove tutti i caratteri che non sono validi per Base64
        Dim validChars As New StringBuilder()
        For Each c As Char In cleaned
            ' Base64 valido: A-Z, a-z, 0-9, +, /, = (padding)
            If (c >= "A"c AndAlso c <= "Z"c) OrElse _
               (c >= "a"c AndAlso c <= "z"c) OrElse _
               (c >= "0"c AndAlso c <= "9"c) OrElse _
               c = "+"c OrElse c = "/"c OrElse c = "="c OrElse _
               c = "-"c OrElse c = "_"c Then  ' Supporta anche URL-safe Base64
                validChars.Append(c)
            End If
        Next

        cleaned = validChars.ToString()

        If String.IsNullOrEmpty(cleaned) Then
            Throw New ArgumentException("La stringa Base64 non contiene caratteri validi")
        End If

        ' Converte URL-safe Base64 (con - e _) in Base64 standard (con + e /)
        cleaned = cleaned.Replace("-", "+").Replace("_", "/")

        ' Gestisce il padding: rimuove padding in eccesso
        Dim paddingCount As Integer = 0
        For i As Integer = cleaned.Length - 1 To 0 Step -1
            If cleaned(i) = "="c Then
                paddingCount += 1
            Else
                Exit For
            End If
        Next

        ' Rimuove padding in eccesso (max 2 per Base64)
        If paddingCount > 2 Then
            cleaned = cleaned.Substring(0, cleaned.Length - (paddingCount - 2))
        End If

        ' Aggiunge padding mancante se necessario
        Dim remainder As Integer = cleaned.Length Mod 4
        If remainder > 0 Then
            Dim paddingNeeded As Integer = 4 - remainder
            cleaned = cleaned.PadRight(cleaned.Length + paddingNeeded, "="c)
        End If

        ' Verifica che la lunghezza sia multipla di 4
        If cleaned.Length Mod 4 <> 0 Then
            Throw New ArgumentException($"Lunghezza Base64 non valida dopo il padding: {cleaned.Length}")
        End If

        Return cleaned
    End Function

    ''' <summary>
    ''' Confronto a tempo costante per prevenire timing attacks
    ''' </summary>
    Private Function ConstantTimeCompare(a As Byte(), b As Byte()) As Boolean
        If a.Length <> b.Length Then
            Return False
        End If

        Dim result As Integer = 0
        For i = 0 To a.Length - 1
            result = result Or (a(i) Xor b(i))
        Next

        Return result = 0
    End Function

    ''' <summary>
    ''' Decodifica e verifica un token Fernet (formato standard cryptography Python)
    ''' Fernet: version(1) + timestamp(8) + iv(16) + ciphertext(variable) + hmac(32)
    ''' Base64URL encoding
    ''' </summary>
    Private Function DecryptFernetToken(tokenBytes As Byte(), signingKey As Byte(), encryptionKey As Byte()) As String
        Dim index As Integer = 0

        ' Fernet format: version(1) + timestamp(8) + iv(16) + ciphertext(variable) + hmac(32)
        If tokenBytes.Length < 57 Then
            Throw New ArgumentException("Token Fernet troppo corto")
        End If

        ' Versione (1 byte) - deve essere 0x80 per Fernet
        Dim version As Byte = tokenBytes(index)
        index += 1
        If version <> &H80 Then
            Throw New ArgumentException($"Versione token Fernet non supportata: {version:X2}. Attesa: 0x80")
        End If

        ' Timestamp (8 bytes) - non verificato, serve solo per il payload HMAC
        Dim timestampBytes(7) As Byte
        Array.Copy(tokenBytes, index, timestampBytes, 0, 8)
        index += 8

        ' IV (16 bytes)
        Dim ivLength As Integer = 16
        If tokenBytes.Length < index + ivLength Then
            Throw New ArgumentException("Token Fernet incompleto: IV mancante")
        End If
        Dim iv(ivLength - 1) As Byte
        Array.Copy(tokenBytes, index, iv, 0, ivLength)
        index += ivLength

        ' Ciphertext e HMAC (gli ultimi 32 bytes sono l'HMAC)
        Dim hmacLength As Integer = 32
        Dim ciphertextLength As Integer = tokenBytes.Length - index - hmacLength
        If ciphertextLength <= 0 Then
            Throw New ArgumentException("Token Fernet incompleto: ciphertext mancante")
        End If

        Dim ciphertext(ciphertextLength - 1) As Byte
        Array.Copy(tokenBytes, index, ciphertext, 0, ciphertextLength)

        Dim hmacBytes(hmacLength - 1) As Byte
        Array.Copy(tokenBytes, tokenBytes.Length - hmacLength, hmacBytes, 0, hmacLength)

        ' Prepara il payload per HMAC verification (tutto tranne l'HMAC finale)
        Dim payload(25 + ciphertextLength - 1) As Byte ' 1 + 8 + 16 + ciphertext
        Dim payloadIndex As Integer = 0
        payload(payloadIndex) = version : payloadIndex += 1
        Array.Copy(timestampBytes, 0, payload, payloadIndex, 8) : payloadIndex += 8
        Array.Copy(iv, 0, payload, payloadIndex, 16) : payloadIndex += 16
        Array.Copy(ciphertext, 0, payload, payloadIndex, ciphertextLength)

        ' Verifica HMAC prima della decrittografia (SHA256) usando HMAC key
        Dim computedHmac As Byte()
        Using hmac As New HMACSHA256(encryptionKey)
            computedHmac = hmac.ComputeHash(payload)
        End Using

        ' Verifica HMAC con confronto a tempo costante (previene timing attacks)
        If Not ConstantTimeCompare(hmacBytes, computedHmac) Then
            Throw New CryptographicException("HMAC non valido: il token potrebbe essere stato modificato o corrotto")
        End If

        ' Decrittografia AES-CBC con signing key
        Using aes As Aes = Aes.Create()
            aes.Key = signingKey
            aes.Mode = CipherMode.CBC
            aes.Padding = PaddingMode.PKCS7
            aes.IV = iv

            Using decryptor As ICryptoTransform = aes.CreateDecryptor()
                Dim decryptedBytes As Byte() = decryptor.TransformFinalBlock(ciphertext, 0, ciphertext.Length)
                Return Encoding.UTF8.GetString(decryptedBytes)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Decripta il codice (supporta sia formato Fernet cryptography Python che formato semplice legacy)
    ''' Fernet format: version(1) + timestamp(8) + iv(16) + ciphertext(variable) + hmac(32)
    ''' Legacy format: iv(16) + ciphertext(meno stabile, non raccomandato)
    ''' </summary>
    Public Function DecryptCode(encryptedCode As String) As String
        Try
            ' Pulisce la stringa Base64 prima di decodificare
            If String.IsNullOrEmpty(encryptedCode) Then
                Throw New ArgumentException("La chiave licenza è vuota o nulla")
            End If

            Dim cleanedBase64 As String = Nothing
            Try
                cleanedBase64 = CleanBase64String(encryptedCode)
            Catch ex As ArgumentException
                Throw New ArgumentException($"Errore nella pulizia della chiave licenza: {ex.Message}. Verificare che la chiave sia completa e corretta.", ex)
            End Try

            ' Verifica finale prima della conversione
            If String.IsNullOrEmpty(cleanedBase64) Then
                Throw New ArgumentException("La chiave licenza è vuota o non valida dopo la pulizia")
            End If

            ' Decodifica Base64
            Dim tokenBytes As Byte() = Nothing
            Try
                tokenBytes = Convert.FromBase64String(cleanedBase64)
            Catch ex As FormatException
                Throw New ArgumentException($"Formato chiave licenza non valido: {ex.Message}. Verificare che la chiave sia completa e corretta. Chiave pulita (primi 50 caratteri): {If(cleanedBase64.Length > 50, cleanedBase64.Substring(0, 50) & "...", cleanedBase64)}", ex)
            End Try

            If tokenBytes Is Nothing OrElse tokenBytes.Length = 0 Then
                Throw New ArgumentException("Token decodificato vuoto")
            End If

            ' Deriva le chiavi dal password usando PBKDF2 (32 bytes = 256 bit)
            Dim saltBytes As Byte() = Encoding.UTF8.GetBytes(Salt)
            Using pbkdf2 As New Rfc2898DeriveBytes(Password, saltBytes, 100000, HashAlgorithmName.SHA256)
                ' Genera la chiave Fernet (32 bytes): base64url encode della chiave derivata,
                ' poi riconvertita in Base64 standard per la decodifica
                Dim keyBase64Url As String = Convert.ToBase64String(pbkdf2.GetBytes(32)).Replace("+"c, "-"c).Replace("/"c, "_"c).Replace("-"c, "+"c).Replace("_"c, "/"c)
                ' Aggiunge padding per renderlo decodificabile
                Dim paddingNeeded As Integer = (4 - keyBase64Url.Length Mod 4) Mod 4
                keyBase64Url = keyBase64Url.PadRight(keyBase64Url.Length + paddingNeeded, "="c)
                ' Decodifica per ottenere i 32 bytes della chiave Fernet
                Dim fernetKeyBytes As Byte() = Convert.FromBase64String(keyBase64Url)

                ' Verifica che la chiave Fernet sia di 32 bytes
                If fernetKeyBytes.Length <> 32 Then
                    Throw New ArgumentException($"Chiave Fernet ha dimensione errata: {fernetKeyBytes.Length} byte (attesi 32)")
                End If

                ' Divide la chiave Fernet: primi 16 bytes = signing key, ultimi 16 bytes = encryption key
                Dim signingKey(15) As Byte ' prime 16 bytes (AES key)
                Array.Copy(fernetKeyBytes, 0, signingKey, 0, 16)
                Dim encryptionKey(15) As Byte ' ultimi 16 bytes (per HMAC)
                Array.Copy(fernetKeyBytes, 16, encryptionKey, 0, 16)

                ' Verifica formato Fernet: versione + timestamp + iv + ciphertext + hmac
                ' Minimo: 1 + 8 + 16 + 16 + 32 = 73 bytes
                If tokenBytes.Length >= 73 Then
                    Try
                        Return DecryptFernetToken(tokenBytes, signingKey, encryptionKey)
                    Catch ex As Exception
                        Throw New Exception($"Errore nella decrittografia Fernet: {ex.Message}", ex)
                    End Try
                End If

                ' Formato legacy: IV (16 bytes) + ciphertext (meno sicuro)
                ' Verifica lunghezza minima reale
                If tokenBytes.Length < 32 Then
                    Throw New ArgumentException($"Token troppo corto: {tokenBytes.Length} byte (minimo 32 byte richiesti per formato semplice)")
                End If

                Dim ivLength As Integer = 16

                Dim iv(ivLength - 1) As Byte
                Array.Copy(tokenBytes, 0, iv, 0, ivLength)

                Dim ciphertextLength As Integer = tokenBytes.Length - ivLength
                Dim ciphertext(ciphertextLength - 1) As Byte
                Array.Copy(tokenBytes, ivLength, ciphertext, 0, ciphertextLength)

                ' Decrittografia AES-CBC (formato legacy) con signing key
                Using aes As Aes = Aes.Create()
                    aes.Key = signingKey ' Usa la prima metà della chiave derivata per AES
                    aes.Mode = CipherMode.CBC
                    aes.Padding = PaddingMode.PKCS7
                    aes.IV = iv

                    Using decryptor As ICryptoTransform = aes.CreateDecryptor()
                        Dim decryptedBytes As Byte() = decryptor.TransformFinalBlock(ciphertext, 0, ciphertext.Length)
                        Return Encoding.UTF8.GetString(decryptedBytes)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception($"Errore durante la decrittografia: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Verifica se la licenza è valida
    ''' </summary>
    Public Function VerifyLicense(encryptedKey As String) As (IsValid As Boolean, ErrorMessage As String)
        Try
            If String.IsNullOrEmpty(encryptedKey) Then
                Return (False, "Chiave licenza non fornita")
            End If

            ' Genera il codice hardware attuale
            Dim currentCode As String = GenerateHardwareCode()

            ' Decripta la chiave fornita
            Dim decryptedCode As String = DecryptCode(encryptedKey)

            ' Confronta
            If currentCode = decryptedCode Then
                Return (True, "Licenza valida")
            Else
                Return (False, "Licenza non valida per questo computer")
            End If
        Catch ex As Exception
            Return (False, $"Errore durante la verifica della licenza: {ex.Message}")
        End Try
    End Function
End Class
End Namespace
