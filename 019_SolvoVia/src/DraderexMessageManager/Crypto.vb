Option Explicit On
Option Strict On

Imports System.IO
Imports System.Security.Cryptography

Namespace DraderexMessageManager
    ''' <summary>
    ''' The tunnel's encryption, one instance per connection and the same on both ends. The
    ''' handshake first swaps RSA public keys (ProcessPublicKey), then each end sends its own AES
    ''' "ongoing" key encrypted with the other end's public key (ProcessOnGoingKey). From then on
    ''' each end encrypts what it sends with its own AES key and decrypts what it receives with the
    ''' other end's key.
    ''' </summary>
    ''' <remarks>
    ''' Public key on the wire: [Int16 modulus length][modulus][exponent], both big-endian as RSA
    ''' parameters are exported. Ongoing key: the 32-byte AES key under RSA with OAEP padding.
    ''' Tunnel frame body: [16-byte IV][AES-256-CBC with PKCS7 padding of the whole plain frame,
    ''' its own two length bytes included]; a plain frame of 8000 bytes becomes 8032 bytes, within
    ''' the 8098 the receive buffer holds.
    ''' </remarks>
    Public Class Crypto

        Private Const AesKeyLengthInBytes As Integer = 32
        Private Const AesBlockLengthInBytes As Integer = 16
        Private Const RsaKeyLengthInBits As Integer = 2048

        ''' <summary>
        ''' The RSA key pair of this process. Making one takes seconds on some runtimes, so it is made
        ''' once and used for every connection; the AES keys are new for each connection.
        ''' </summary>
        Private Shared ReadOnly OurRsaKeyPair As New Lazy(Of RSAParameters)(AddressOf CreateRsaKeyPair)

        Private ReadOnly m_OurOngoingAesKey As Byte()
        Private m_OtherEndsOngoingAesKey As Byte()
        Private m_OtherEndsPublicKey As RSAParameters
        Private m_HaveOtherEndsPublicKey As Boolean
        Private m_RsaOurPublicKeyBytesEncrypted As Byte()

        Public Sub New()
            m_OurOngoingAesKey = New Byte(AesKeyLengthInBytes - 1) {}
            Using random As New RNGCryptoServiceProvider()
                random.GetBytes(m_OurOngoingAesKey)
            End Using
        End Sub

        Private Shared Function CreateRsaKeyPair() As RSAParameters
            Using rsa As New RSACryptoServiceProvider(RsaKeyLengthInBits)
                rsa.PersistKeyInCsp = False
                Return rsa.ExportParameters(True)
            End Using
        End Function

        ''' <summary>
        ''' Our public key as sent in ProcessPublicKey, after the protocol version byte.
        ''' </summary>
        Public ReadOnly Property RsaOurPublicKeyBytesEncrypted As Byte()
            Get
                If m_RsaOurPublicKeyBytesEncrypted Is Nothing Then
                    Dim publicKey = OurRsaKeyPair.Value
                    Using stream As New MemoryStream()
                        stream.Write(BitConverter.GetBytes(CShort(publicKey.Modulus.Length)), 0, 2)
                        stream.Write(publicKey.Modulus, 0, publicKey.Modulus.Length)
                        stream.Write(publicKey.Exponent, 0, publicKey.Exponent.Length)
                        m_RsaOurPublicKeyBytesEncrypted = stream.ToArray()
                    End Using
                End If
                Return m_RsaOurPublicKeyBytesEncrypted
            End Get
        End Property

        ''' <summary>
        ''' Reads the other end's ProcessPublicKey data: the protocol version byte, then the key as
        ''' RsaOurPublicKeyBytesEncrypted lays it out.
        ''' </summary>
        Public Sub DecodeOtherEndsPublicKey(ByVal messageData As Byte())
            If messageData Is Nothing OrElse messageData.Length < 4 Then
                Throw New CryptographicException("The other end sent no public key.")
            End If
            Dim modulusLength As Integer = BitConverter.ToInt16(messageData, 1)
            Dim exponentLength As Integer = messageData.Length - 3 - modulusLength
            If modulusLength <= 0 OrElse exponentLength <= 0 Then
                Throw New CryptographicException("The other end's public key is malformed.")
            End If
            Dim publicKey As New RSAParameters()
            publicKey.Modulus = New Byte(modulusLength - 1) {}
            publicKey.Exponent = New Byte(exponentLength - 1) {}
            Array.Copy(messageData, 3, publicKey.Modulus, 0, modulusLength)
            Array.Copy(messageData, 3 + modulusLength, publicKey.Exponent, 0, exponentLength)
            m_OtherEndsPublicKey = publicKey
            m_HaveOtherEndsPublicKey = True
        End Sub

        ''' <summary>
        ''' Our AES key encrypted with the other end's public key, as sent in ProcessOnGoingKey.
        ''' </summary>
        Public ReadOnly Property OurOngoingAesKeyEncrypted As Byte()
            Get
                If Not m_HaveOtherEndsPublicKey Then
                    Throw New CryptographicException("The other end's public key has not been received.")
                End If
                Using rsa As New RSACryptoServiceProvider()
                    rsa.PersistKeyInCsp = False
                    rsa.ImportParameters(m_OtherEndsPublicKey)
                    Return rsa.Encrypt(m_OurOngoingAesKey, True)
                End Using
            End Get
        End Property

        ''' <summary>
        ''' Decrypts the other end's ProcessOnGoingKey data with our private key.
        ''' </summary>
        Public Sub DecodeOtherEndsOngoingKey(ByVal messageData As Byte())
            If messageData Is Nothing Then
                Throw New CryptographicException("The other end sent no ongoing key.")
            End If
            Dim key As Byte()
            Using rsa As New RSACryptoServiceProvider()
                rsa.PersistKeyInCsp = False
                rsa.ImportParameters(OurRsaKeyPair.Value)
                key = rsa.Decrypt(messageData, True)
            End Using
            If key.Length <> AesKeyLengthInBytes Then
                Throw New CryptographicException("The other end's ongoing key has the wrong length.")
            End If
            m_OtherEndsOngoingAesKey = key
        End Sub

        ''' <summary>
        ''' Encrypts the whole plain frame (FullMessage up to DisplacementIndex) with our AES key.
        ''' The caller puts the 2-byte length of the result in front of it.
        ''' </summary>
        Public Function EncodeMessageForTunnelSend(ByVal messageToSend As Message) As Byte()
            Using aes As Aes = CreateAes(m_OurOngoingAesKey)
                aes.GenerateIV()
                Using encryptor = aes.CreateEncryptor()
                    Dim cipher = encryptor.TransformFinalBlock(messageToSend.FullMessage, 0, messageToSend.DisplacementIndex)
                    Dim result = New Byte(AesBlockLengthInBytes + cipher.Length - 1) {}
                    Array.Copy(aes.IV, 0, result, 0, AesBlockLengthInBytes)
                    Array.Copy(cipher, 0, result, AesBlockLengthInBytes, cipher.Length)
                    Return result
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Decrypts one received frame. The buffer holds the 2-byte length prefix followed by the
        ''' encrypted body, lengthIncludingPrefix bytes in all. Returns the whole plain frame, its own
        ''' length bytes included, ready to copy into a Message's FullMessage.
        ''' </summary>
        Public Function DecryptMessageFromTunnelReceive(ByVal receivedBytes As Byte(), ByVal lengthIncludingPrefix As Integer) As Byte()
            Const PrefixLength As Integer = MessageManager.ProtocolLengthOfMessageLength
            Dim cipherLength = lengthIncludingPrefix - PrefixLength - AesBlockLengthInBytes
            If m_OtherEndsOngoingAesKey Is Nothing Then
                Throw New CryptographicException("The other end's ongoing key has not been received.")
            End If
            If cipherLength <= 0 OrElse cipherLength Mod AesBlockLengthInBytes <> 0 Then
                Throw New CryptographicException(String.Format("Invalid encrypted message length {0}.", lengthIncludingPrefix))
            End If
            Using aes As Aes = CreateAes(m_OtherEndsOngoingAesKey)
                Dim iv = New Byte(AesBlockLengthInBytes - 1) {}
                Array.Copy(receivedBytes, PrefixLength, iv, 0, AesBlockLengthInBytes)
                aes.IV = iv
                Using decryptor = aes.CreateDecryptor()
                    Return decryptor.TransformFinalBlock(receivedBytes, PrefixLength + AesBlockLengthInBytes, cipherLength)
                End Using
            End Using
        End Function

        Private Shared Function CreateAes(ByVal key As Byte()) As Aes
            Dim aes As Aes = Aes.Create()
            aes.Mode = CipherMode.CBC
            aes.Padding = PaddingMode.PKCS7
            aes.KeySize = AesKeyLengthInBytes * 8
            aes.Key = key
            Return aes
        End Function

    End Class
End Namespace
