Option Explicit On
Option Strict On
Imports System.Security.Cryptography
Imports System.IO

Friend Module modCrypto

#Region "SHA1 One-Way Hashing Functions"

    ' Function to calculate SHA1 byte array and return as a Base64 encoded string
    Friend Function HashSHA1ToBase64String(ByVal Value As String) As String
        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA1HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA1 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA1Managed

        ' Generate an SHA1 one-way hash byte array
        SHA1HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        SHA1HashValue = HashProvider.ComputeHash(SHA1HashValue)
        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the Base64 string of the SHA1 one-way hash
        Return System.Convert.ToBase64String(SHA1HashValue)

    End Function

#End Region

#Region "SHA256 One-Way Hashing Functions"

    ' Function to calculate SHA256 byte array and return as a Base64 encoded string
    Friend Function HashSHA256ToBase64String(ByVal Value As String) As String

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA256HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA256 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA256Managed

        ' Generate an SHA256 one-way hash byte array
        SHA256HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        SHA256HashValue = HashProvider.ComputeHash(SHA256HashValue)
        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the Base64 string of the SHA256 one-way hash
        Return System.Convert.ToBase64String(SHA256HashValue)

    End Function

#End Region

#Region "SHA384 One-Way Hashing Functions"

    ' Function to calculate SHA384 byte array and return as a Base64 encoded string
    Friend Function HashSHA384ToBase64String(ByVal Value As String) As String

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA384HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA384 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA384Managed

        ' Generate an SHA384 one-way hash byte array
        SHA384HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        SHA384HashValue = HashProvider.ComputeHash(SHA384HashValue)
        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the Base64 string of the SHA384 one-way hash
        Return System.Convert.ToBase64String(SHA384HashValue)

    End Function

#End Region

#Region "SHA512 One-Way Hashing Functions"

    ' Function to calculate SHA512 byte array and return as a Base64 encoded string
    Friend Function HashSHA512ToBase64String(ByVal Value As String) As String

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA512HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA512 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA512Managed

        ' Generate an SHA512 one-way hash byte array
        SHA512HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        SHA512HashValue = HashProvider.ComputeHash(SHA512HashValue)
        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the Base64 string of the SHA512 one-way hash
        Return System.Convert.ToBase64String(SHA512HashValue)

    End Function

#End Region

#Region "MD5 One-Way Hashing Functions"

    ' Function to calculate MD5 byte array and return as a Base64 encoded string
    Friend Function HashMD5ToBase64String(ByVal Value As String) As String

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim MD5HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for MD5 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.MD5CryptoServiceProvider

        ' Generate an MD5 one-way hash byte array
        MD5HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        MD5HashValue = HashProvider.ComputeHash(MD5HashValue)
        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the Base64 string of the MD5 one-way hash
        Return System.Convert.ToBase64String(MD5HashValue)

    End Function

#End Region

#Region " SHA-1 HASH TO BYTE ARRAY "

    ' Function to calculate SHA1 hash and return as a byte array
    Friend Function HashSHA1ToByteArray(ByVal Value As String) As Byte()

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA1HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA1 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA1Managed

        ' Generate an SHA1 one-way hash byte array
        SHA1HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        SHA1HashValue = HashProvider.ComputeHash(SHA1HashValue)

        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the hash as a byte array
        Return SHA1HashValue

    End Function

#End Region

#Region " SHA-256 HASH TO BYTE ARRAY "

    ' Function to calculate SHA256 hash and return as a byte array
    Friend Function HashSHA256ToByteArray(ByVal Value As String) As Byte()

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA256HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA256 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA256Managed

        ' Generate an SHA256 one-way hash byte array
        SHA256HashValue = System.Text.Encoding.ASCII.GetBytes(Value)
        SHA256HashValue = HashProvider.ComputeHash(SHA256HashValue)

        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the hash as a byte array
        Return SHA256HashValue

    End Function

#End Region

#Region " SHA-384 HASH TO BYTE ARRAY "

    ' Function to calculate SHA384 hash and return as a byte array
    Friend Function HashSHA384ToByteArray(ByVal Value As String) As Byte()

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA384HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA384 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA384Managed

        ' Generate an SHA384 one-way hash byte array
        SHA384HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        SHA384HashValue = HashProvider.ComputeHash(SHA384HashValue)

        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the hash as a byte array
        Return SHA384HashValue

    End Function

#End Region

#Region " SHA-512 HASH TO BYTE ARRAY "

    ' Function to calculate SHA512 hash and return as a byte array
    Friend Function HashSHA512ToByteArray(ByVal Value As String) As Byte()

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA512HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA512 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA512Managed

        ' Generate an SHA512 one-way hash byte array
        SHA512HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        SHA512HashValue = HashProvider.ComputeHash(SHA512HashValue)

        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the hash as a byte array
        Return SHA512HashValue

    End Function

#End Region

#Region " MD5 HASH TO BYTE ARRAY "

    ' Function to calculate MD5 hash and return as a byte array
    Friend Function HashMD5ToByteArray(ByVal Value As String) As Byte()

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim MD5HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for MD5 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.MD5CryptoServiceProvider

        ' Generate an MD5 one-way hash byte array
        MD5HashValue = System.Text.Encoding.ASCII.GetBytes(Value)

        MD5HashValue = HashProvider.ComputeHash(MD5HashValue)

        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the hash as a byte array
        Return MD5HashValue

    End Function

#End Region

#Region " TRIPLE-DES ENCRYPTION "

    ' Function to encrypt a string with Triple-DES encryption using SHA512 one-way hashing for the keys
    Friend Function EncryptTripleDESToBase64String(ByVal Value As String, ByVal Password As String) As String

        Dim TripleDESKey(23) As Byte
        Dim TripleDESIv(7) As Byte


        ' Retrieve the SHA512 one-way hash byte array from the Password
        Dim HashKey() As Byte = HashSHA512ToByteArray(Password)


        ' Create our Key from the first twenty-four bytes of the hash -- 192bit Key
        Dim IntK As Integer
        For IntK = 0 To 23
            TripleDESKey(IntK) = HashKey(IntK)
        Next

        ' Create our IV from the next eight bytes of the hash
        IntK = 24
        Do
            TripleDESIv(IntK - 24) = HashKey(IntK)
            IntK += 1
        Loop While IntK <= 31

        ' Instantiate a Triple-DES Cryptographic Service Provider object
        Dim myTripleDESCryptoServiceProvider As New TripleDESCryptoServiceProvider

        ' Set our Key and IV for the symmetric algorithm
        myTripleDESCryptoServiceProvider.Key = TripleDESKey
        myTripleDESCryptoServiceProvider.IV = TripleDESIv
        myTripleDESCryptoServiceProvider.Padding = PaddingMode.Zeros

        ' Instantiate the MemoryStream object to read the encrypted data
        Dim ms As New MemoryStream
        ' SetLength and Position of the MemoryStream should be set to zero before use
        ms.SetLength(0)
        ' Instantiate a Crypto Stream object to read the encryption process
        Dim encStream As New CryptoStream(ms, myTripleDESCryptoServiceProvider.CreateEncryptor, CryptoStreamMode.Write)
        ' Begin writing the Crypto Stream
        encStream.Write(System.Text.Encoding.UTF8.GetBytes(Value), 0, _
                                    System.Text.Encoding.UTF8.GetBytes(Value).Length)
        encStream.FlushFinalBlock()
        ' Convert to a string
        Dim ReturnString As String = Convert.ToBase64String(ms.ToArray())
        ' When we are completely done with the CryptoStream object
        ' close the stream to guarantee there are no security leaks
        ms.Close()
        encStream.Clear()
        ms = Nothing
        encStream = Nothing
        HashKey = Nothing
        TripleDESKey = Nothing
        TripleDESIv = Nothing
        myTripleDESCryptoServiceProvider.Clear()
        myTripleDESCryptoServiceProvider = Nothing
        IntK = 0

        Return ReturnString


    End Function


    ' Function to decrypt a string with Triple-DES encryption using SHA512 one-way hashing for the keys
    Friend Function DecryptTripleDESFromBase64String(ByVal Value As String, ByVal Password As String) As String

        Dim TripleDESKey(23) As Byte
        Dim TripleDESIv(7) As Byte


        ' Retrieve the SHA512 one-way hash byte array from the Password
        Dim HashKey() As Byte = HashSHA512ToByteArray(Password)

        ' Create our Key from the first twenty-four bytes of the hash -- 192bit Key
        Dim IntK As Integer
        For IntK = 0 To 23
            TripleDESKey(IntK) = HashKey(IntK)
        Next

        ' Create our IV from the next eight bytes of the hash
        IntK = 24
        Do
            TripleDESIv(IntK - 24) = HashKey(IntK)
            IntK += 1
        Loop While IntK <= 31

        ' Instantiate an Triple-DES Cryptographic Service Provider object
        Dim myTripleDESCryptoServiceProvider As New TripleDESCryptoServiceProvider

        ' Set our Key and IV for the symmetric algorithm
        myTripleDESCryptoServiceProvider.Key = TripleDESKey
        myTripleDESCryptoServiceProvider.IV = TripleDESIv
        myTripleDESCryptoServiceProvider.Padding = PaddingMode.Zeros

        ' Instantiate the MemoryStream object to read the decrypted data
        Dim ms As New MemoryStream
        ' SetLength and Position of the MemoryStream should be set to zero before use
        ms.SetLength(0)
        ' Instantiate a Crypto Stream object to read the decryption process
        Dim decStream As New CryptoStream(ms, myTripleDESCryptoServiceProvider.CreateDecryptor, CryptoStreamMode.Write)
        ' Begin writing the Crypto Stream
        decStream.Write(System.Convert.FromBase64String(Value), 0, _
                                    System.Convert.FromBase64String(Value).Length)
        decStream.FlushFinalBlock()
        ' Convert to a string
        ' Zero padding fills the last block with NULs, which are not part of the value.
        Dim ReturnString As String = System.Text.Encoding.UTF8.GetString(ms.ToArray()).TrimEnd(ControlChars.NullChar)
        ' When we are completely done with the CryptoStream object
        ' close the stream to guarantee there are no security leaks
        ms.Close()
        decStream.Clear()
        ms = Nothing
        decStream = Nothing
        HashKey = Nothing
        TripleDESKey = Nothing
        TripleDESIv = Nothing
        myTripleDESCryptoServiceProvider.Clear()
        myTripleDESCryptoServiceProvider = Nothing
        IntK = 0

        Return ReturnString

    End Function

#End Region

#Region " DES ENCRYPTION "

    ' Function to encrypt a string with DES encryption using SHA512 one-way hashing for the keys
    Friend Function EncryptDESToBase64String(ByVal Value As String, ByVal Password As String) As String

        Dim DESKey(7) As Byte
        Dim DESIv(7) As Byte


        ' Retrieve the SHA512 one-way hash byte array from the Password
        Dim HashKey() As Byte = HashSHA512ToByteArray(Password)

        ' Create our Key from the first eight bytes of the hash -- 64bit Key
        Dim IntK As Integer
        For IntK = 0 To 7
            DESKey(IntK) = HashKey(IntK)
        Next

        ' Create our IV from the next eight bytes of the hash
        IntK = 8
        Do
            DESIv(IntK - 8) = HashKey(IntK)
            IntK += 1
        Loop While IntK <= 15

        ' Instantiate a DES Cryptographic Service Provider object
        Dim myDESCryptoServiceProvider As New DESCryptoServiceProvider

        ' Set our Key and IV for the symmetric algorithm
        myDESCryptoServiceProvider.Key = DESKey
        myDESCryptoServiceProvider.IV = DESIv
        myDESCryptoServiceProvider.Padding = PaddingMode.Zeros

        ' Instantiate the MemoryStream object to read the encrypted data
        Dim ms As New MemoryStream
        ' SetLength and Position of the MemoryStream should be set to zero before use
        ms.SetLength(0)
        ' Instantiate a Crypto Stream object to read the encryption process
        Dim encStream As New CryptoStream(ms, myDESCryptoServiceProvider.CreateEncryptor, CryptoStreamMode.Write)
        ' Begin writing the Crypto Stream
        encStream.Write(System.Text.Encoding.UTF8.GetBytes(Value), 0, _
                                     System.Text.Encoding.UTF8.GetBytes(Value).Length)
        encStream.FlushFinalBlock()
        ' Convert to a string
        Dim ReturnString As String = Convert.ToBase64String(ms.ToArray())
        ' When we are completely done with the CryptoStream object
        ' close the stream to guarantee there are no security leaks
        ms.Close()
        encStream.Clear()
        ms = Nothing
        encStream = Nothing
        HashKey = Nothing
        DESKey = Nothing
        DESIv = Nothing
        myDESCryptoServiceProvider.Clear()
        myDESCryptoServiceProvider = Nothing
        IntK = 0

        Return ReturnString

    End Function

    ' Function to decrypt a string with DES encryption using SHA512 one-way hashing for the keys
    Friend Function DecryptDESFromBase64String(ByVal Value As String, ByVal Password As String) As String

        Dim DESKey(7) As Byte
        Dim DESIv(7) As Byte

        ' Retrieve the SHA512 one-way hash byte array from the Password
        Dim HashKey() As Byte = HashSHA512ToByteArray(Password)


        ' Create our Key from the first eight bytes of the hash -- 64bit Key
        Dim IntK As Integer
        For IntK = 0 To 7
            DESKey(IntK) = HashKey(IntK)
        Next

        ' Create our IV from the next eight bytes of the hash
        IntK = 8
        Do
            DESIv(IntK - 8) = HashKey(IntK)
            IntK += 1
        Loop While IntK <= 15

        ' Instantiate an DES Cryptographic Service Provider object
        Dim myDESCryptoServiceProvider As New DESCryptoServiceProvider

        ' Set our Key and IV for the symmetric algorithm
        myDESCryptoServiceProvider.Key = DESKey
        myDESCryptoServiceProvider.IV = DESIv
        myDESCryptoServiceProvider.Padding = PaddingMode.Zeros

        ' Instantiate the MemoryStream object to read the decrypted data
        Dim ms As New MemoryStream
        ' SetLength and Position of the MemoryStream should be set to zero before use
        ms.SetLength(0)
        ' Instantiate a Crypto Stream object to read the decryption process
        Dim decStream As New CryptoStream(ms, myDESCryptoServiceProvider.CreateDecryptor, CryptoStreamMode.Write)
        ' Begin writing the Crypto Stream
        decStream.Write(System.Convert.FromBase64String(Value), 0, _
                                    System.Convert.FromBase64String(Value).Length)
        decStream.FlushFinalBlock()
        ' Convert to a string
        ' Zero padding fills the last block with NULs, which are not part of the value.
        Dim ReturnString As String = System.Text.Encoding.UTF8.GetString(ms.ToArray()).TrimEnd(ControlChars.NullChar)
        ' When we are completely done with the CryptoStream object
        ' close the stream to guarantee there are no security leaks
        ms.Close()
        decStream.Clear()
        ms = Nothing
        decStream = Nothing
        HashKey = Nothing
        DESKey = Nothing
        DESIv = Nothing
        myDESCryptoServiceProvider.Clear()
        myDESCryptoServiceProvider = Nothing
        IntK = 0

        Return ReturnString

    End Function

#End Region

#Region " RC2 ENCRYPTION "

    ' Function to encrypt a string with RSA RC2 encryption using SHA512 one-way hashing for the keys
    Friend Function EncryptRC2ToBase64String(ByVal Value As String, ByVal Password As String) As String

        Dim RC2Key(15) As Byte
        Dim RC2Iv(7) As Byte

        Dim ReturnString As String

        ' Retrieve the SHA512 one-way hash byte array from the Password
        Dim HashKey() As Byte = HashSHA512ToByteArray(Password)


        ' Create our Key from the first sixteen bytes of the hash -- 128bit Key
        Dim IntK As Integer
        For IntK = 0 To 15
            RC2Key(IntK) = HashKey(IntK)
        Next

        ' Create our IV from the next eight bytes of the hash
        IntK = 16
        Do
            RC2Iv(IntK - 16) = HashKey(IntK)
            IntK += 1
        Loop While IntK <= 23

        ' Instantiate an RC2 Cryptographic Service Provider object
        Dim myRC2CryptoServiceProvider As New RC2CryptoServiceProvider

        ' Set our Key and IV for the symmetric algorithm
        myRC2CryptoServiceProvider.Key = RC2Key
        myRC2CryptoServiceProvider.IV = RC2Iv
        myRC2CryptoServiceProvider.Padding = PaddingMode.Zeros

        ' Instantiate the MemoryStream object to read the encrypted data
        Dim ms As New MemoryStream
        ' SetLength and Position of the MemoryStream should be set to zero before use
        ms.SetLength(0)
        ' Instantiate a Crypto Stream object to read the encryption process
        Dim encStream As New CryptoStream(ms, myRC2CryptoServiceProvider.CreateEncryptor, CryptoStreamMode.Write)
        ' Begin writing the Crypto Stream
        encStream.Write(System.Text.Encoding.UTF8.GetBytes(Value), 0, _
                                    System.Text.Encoding.UTF8.GetBytes(Value).Length)
        encStream.FlushFinalBlock()
        ' Convert to a string
        ReturnString = Convert.ToBase64String(ms.ToArray())
        ' When we are completely done with the CryptoStream object
        ' close the stream to guarantee there are no security leaks
        ms.Close()
        encStream.Clear()
        ms = Nothing
        encStream = Nothing
        HashKey = Nothing
        RC2Key = Nothing
        RC2Iv = Nothing
        myRC2CryptoServiceProvider.Clear()
        myRC2CryptoServiceProvider = Nothing
        IntK = 0

        Return ReturnString

    End Function


    ' Function to decrypt a string with RSA RC2 encryption using SHA512 one-way hashing for the keys
    Friend Function DecryptRC2FromBase64String(ByVal Value As String, ByVal Password As String) As String

        Dim RC2Key(15) As Byte
        Dim RC2Iv(7) As Byte


        ' Retrieve the SHA512 one-way hash byte array from the Password
        Dim HashKey() As Byte = HashSHA512ToByteArray(Password)


        ' Create our Key from the first sixteen bytes of the hash -- 128bit Key
        Dim IntK As Integer
        For IntK = 0 To 15
            RC2Key(IntK) = HashKey(IntK)
        Next

        ' Create our IV from the next eight bytes of the hash
        IntK = 16
        Do
            RC2Iv(IntK - 16) = HashKey(IntK)
            IntK += 1
        Loop While IntK <= 23

        ' Instantiate an RC2 Cryptographic Service Provider object
        Dim myRC2CryptoServiceProvider As New RC2CryptoServiceProvider

        ' Set our Key and IV for the symmetric algorithm
        myRC2CryptoServiceProvider.Key = RC2Key
        myRC2CryptoServiceProvider.IV = RC2Iv
        myRC2CryptoServiceProvider.Padding = PaddingMode.Zeros


        ' Instantiate the MemoryStream object to read the decrypted data
        Dim ms As New MemoryStream
        ' SetLength and Position of the MemoryStream should be set to zero before use
        ms.SetLength(0)
        ' Instantiate a Crypto Stream object to read the decryption process
        Dim decStream As New CryptoStream(ms, myRC2CryptoServiceProvider.CreateDecryptor, CryptoStreamMode.Write)
        ' Begin writing the Crypto Stream
        decStream.Write(System.Convert.FromBase64String(Value), 0, _
                                    System.Convert.FromBase64String(Value).Length)
        decStream.FlushFinalBlock()
        ' Convert to a string
        ' Zero padding fills the last block with NULs, which are not part of the value.
        Dim ReturnString As String = System.Text.Encoding.UTF8.GetString(ms.ToArray()).TrimEnd(ControlChars.NullChar)
        ' When we are completely done with the CryptoStream object
        ' close the stream to guarantee there are no security leaks
        ms.Close()
        decStream.Clear()
        ms = Nothing
        decStream = Nothing
        HashKey = Nothing
        RC2Key = Nothing
        RC2Iv = Nothing
        myRC2CryptoServiceProvider.Clear()
        myRC2CryptoServiceProvider = Nothing
        IntK = 0

        Return ReturnString


    End Function

#End Region

#Region " RIJNDAEL ENCRYPTION "

    ' Function to encrypt a string with Rijndael encryption using SHA512 one-way hashing for the keys
    Friend Function EncryptRijndaelToBase64String(ByVal Value As String, ByVal Password As String) As String

        Dim RijndaelKey(31) As Byte
        Dim RijndaelIv(15) As Byte

        Dim ReturnString As String

        ' Retrieve the SHA512 one-way hash byte array from the Password
        Dim HashKey() As Byte = HashSHA512ToByteArray(Password)


        ' Create our Key from the first thirty-two bytes of the hash -- 256bit Key
        Dim IntK As Integer
        For IntK = 0 To 31
            RijndaelKey(IntK) = HashKey(IntK)
        Next

        ' Create our IV from the next sixteen bytes of the hash
        IntK = 32
        Do
            RijndaelIv(IntK - 32) = HashKey(IntK)
            IntK += 1
        Loop While IntK <= 47

        ' Instantiate a Rijndael Cryptographic Service Provider object
        Dim myRijndaelManaged As New RijndaelManaged

        ' Set our Key and IV for the symmetric algorithm
        myRijndaelManaged.Key = RijndaelKey
        myRijndaelManaged.IV = RijndaelIv
        myRijndaelManaged.Padding = PaddingMode.Zeros


        ' Instantiate the MemoryStream object to read the encrypted data
        Dim ms As New MemoryStream
        ' SetLength and Position of the MemoryStream should be set to zero before use
        ms.SetLength(0)
        ' Instantiate a Crypto Stream object to read the encryption process
        Dim encStream As New CryptoStream(ms, myRijndaelManaged.CreateEncryptor, CryptoStreamMode.Write)
        ' Begin writing the Crypto Stream
        encStream.Write(System.Text.Encoding.UTF8.GetBytes(Value), 0, _
                                    System.Text.Encoding.UTF8.GetBytes(Value).Length)
        encStream.FlushFinalBlock()
        ' Convert to a string
        ReturnString = Convert.ToBase64String(ms.ToArray())
        ' When we are completely done with the CryptoStream object
        ' close the stream to guarantee there are no security leaks
        ms.Close()
        encStream.Clear()
        ms = Nothing
        encStream = Nothing
        HashKey = Nothing
        RijndaelKey = Nothing
        RijndaelIv = Nothing
        myRijndaelManaged.Clear()
        myRijndaelManaged = Nothing
        IntK = 0

        Return ReturnString


    End Function


    ' Function to decrypt a string with Rijndael encryption using SHA512 one-way hashing for the keys
    Friend Function DecryptRijndaelFromBase64String(ByVal Value As String, ByVal Password As String) As String

        Dim RijndaelKey(31) As Byte
        Dim RijndaelIv(15) As Byte


        ' Retrieve the SHA512 one-way hash byte array from the Password
        Dim HashKey() As Byte = HashSHA512ToByteArray(Password)

        ' Create our Key from the first thirty-two bytes of the hash -- 256bit Key
        Dim IntK As Integer
        For IntK = 0 To 31
            RijndaelKey(IntK) = HashKey(IntK)
        Next

        ' Create our IV from the next sixteen bytes of the hash
        IntK = 32
        Do
            RijndaelIv(IntK - 32) = HashKey(IntK)
            IntK += 1
        Loop While IntK <= 47

        ' Instantiate an Rijndael Cryptographic Service Provider object
        Dim myRijndaelManaged As New RijndaelManaged

        ' Set our Key and IV for the symmetric algorithm
        myRijndaelManaged.Key = RijndaelKey
        myRijndaelManaged.IV = RijndaelIv
        myRijndaelManaged.Padding = PaddingMode.Zeros


        ' Instantiate the MemoryStream object to read the decrypted data
        Dim ms As New MemoryStream
        ' SetLength and Position of the MemoryStream should be set to zero before use
        ms.SetLength(0)
        ' Instantiate a Crypto Stream object to read the decryption process
        Dim decStream As New CryptoStream(ms, myRijndaelManaged.CreateDecryptor, CryptoStreamMode.Write)
        ' Begin writing the Crypto Stream
        decStream.Write(System.Convert.FromBase64String(Value), 0, _
                                    System.Convert.FromBase64String(Value).Length)
        decStream.FlushFinalBlock()
        ' Convert to a string
        ' Zero padding fills the last block with NULs, which are not part of the value.
        Dim ReturnString As String = System.Text.Encoding.UTF8.GetString(ms.ToArray()).TrimEnd(ControlChars.NullChar)
        ' When we are completely done with the CryptoStream object
        ' close the stream to guarantee there are no security leaks
        ms.Close()
        decStream.Clear()
        ms = Nothing
        decStream = Nothing
        HashKey = Nothing
        RijndaelKey = Nothing
        RijndaelIv = Nothing
        myRijndaelManaged.Clear()
        myRijndaelManaged = Nothing
        IntK = 0

        Return ReturnString

    End Function

#End Region

#Region " Convert Base64 String to Byte Array "

    ' Function to convert a base64 encoded value back to byte array
    Friend Function ConvertBase64StringToBytes(ByVal Value As String) As Byte()

        ' Convert the string to a byte array
        Return System.Convert.FromBase64String(Value)

    End Function

#End Region

#Region " CONVERT BYTE ARRAY TO BASE64 STRING "

    ' Function to convert a byte array to a base64 string
    Friend Function ConvertBytesToBase64String(ByVal Value As Byte()) As String

        ' Convert the byte array to a base64 string
        Return System.Convert.ToBase64String(Value)

    End Function

#End Region

#Region " SHA-512 HASH STRING "

    ' Function to calculate SHA512 hash of a file and return as a Base64 string
    Friend Function HashSHA512FileToBase64String(ByVal file As String) As String

        ' Dimension a byte array to receive the hash from the CryptoServiceProvider object
        Dim SHA512HashValue() As Byte

        ' Instantiate a CryptoServiceProvider object for SHA512 one-way hashing
        Dim HashProvider As New System.Security.Cryptography.SHA512Managed

        ' Generate an SHA512 one-way hash byte array from the file contents
        Dim fs As New FileStream(file, FileMode.Open, FileAccess.Read)
        SHA512HashValue = HashProvider.ComputeHash(fs)
        fs.Close()

        ' When we are completely done with the HashProvider object
        ' clear the buffer to guarantee there are no security leaks
        HashProvider.Clear()

        ' Return the Base64 string of the SHA512 one-way hash
        Return System.Convert.ToBase64String(SHA512HashValue)

    End Function


#End Region


End Module
