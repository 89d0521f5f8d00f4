Option Explicit On
Imports System.Collections.Generic

''' <summary>
''' Holds the vendor credentials and product id passed to the constructor; Product and AllProducts
''' are not set there and stay Nothing until assigned.
''' </summary>
Class Paddle

    Property Product As PaddleProduct
    Property AllProducts As List(Of PaddleProduct)

    Property ApiKey As String
    Property VendorId As String
    Property ProductId As String

    Sub New(apiKey As String, vendorId As String, productId As String)
        Me.ApiKey = apiKey
        Me.VendorId = vendorId
        Me.ProductId = productId
    End Sub


End Class

''' <summary>
''' Serializable snapshot of a product: each property mirrors one on PaddleProduct and carries
''' JsonProperty so Json.NET writes and reads it.
''' </summary>
Class ProductFileData
    <Newtonsoft.Json.JsonProperty>
    Property ProductId As String
    <Newtonsoft.Json.JsonProperty>
    Property ProductName As String
    <Newtonsoft.Json.JsonProperty>
    Property VendorName As String
    <Newtonsoft.Json.JsonProperty>
    Property TrialType As TrialType
    <Newtonsoft.Json.JsonProperty>
    Property TrialText As String
    <Newtonsoft.Json.JsonProperty>
    Property TrialLength As Integer
    <Newtonsoft.Json.JsonProperty>
    Property LastRefreshDate As Date
    <Newtonsoft.Json.JsonProperty>
    Property LastVerifyDate As Date
    <Newtonsoft.Json.JsonProperty>
    Property LastSuccessfulVerifiedDate As Date
    <Newtonsoft.Json.JsonProperty>
    Property BasePrice As Decimal
    <Newtonsoft.Json.JsonProperty>
    Property CurrentPrice As Decimal
    <Newtonsoft.Json.JsonProperty>
    Property DiscountPercent As Decimal
    <Newtonsoft.Json.JsonProperty>
    Property Currency As String
    <Newtonsoft.Json.JsonProperty>
    Property ImagePath As String
    <Newtonsoft.Json.JsonProperty>
    Property ImageUrl As String

    <Newtonsoft.Json.JsonProperty>
    Property ProductType As ProductType

    <Newtonsoft.Json.JsonProperty>
    Property CanForceExit As Boolean

    <Newtonsoft.Json.JsonProperty>
    Property WillContinueAtTrialEnd As Boolean

    <Newtonsoft.Json.JsonProperty>
    Property RecurringBasePrice As Decimal

    <Newtonsoft.Json.JsonProperty>
    Property SubscriptionPlanLength As Integer
    <Newtonsoft.Json.JsonProperty>
    Property SubscriptionPlanType As SubscriptionPlanType
    <Newtonsoft.Json.JsonProperty>
    Property SubscriptionTrialLength As Integer

    ''' <summary>
    ''' Copies all 22 properties one to one from a PaddleProduct, so a property added to this class
    ''' stays at its default unless it is also assigned here. Declared Narrowing, so with Option
    ''' Strict On callers must convert explicitly with CType; a Nothing argument throws on the first
    ''' member read.
    ''' </summary>
    Public Shared Narrowing Operator CType(p As PaddleProduct) As ProductFileData
        Return New ProductFileData() With {
            .ProductId = p.ProductId,
            .ProductName = p.ProductName,
            .VendorName = p.VendorName,
            .TrialType = p.TrialType,
            .TrialText = p.TrialText,
            .TrialLength = p.TrialLength,
            .LastRefreshDate = p.LastRefreshDate,
            .LastVerifyDate = p.LastVerifyDate,
            .LastSuccessfulVerifiedDate = p.LastSuccessfulVerifiedDate,
            .BasePrice = p.BasePrice,
            .CurrentPrice = p.CurrentPrice,
            .DiscountPercent = p.DiscountPercent,
            .Currency = p.Currency,
            .ImagePath = p.ImagePath,
            .ImageUrl = p.ImageUrl,
            .ProductType = p.ProductType,
            .CanForceExit = p.CanForceExit,
            .WillContinueAtTrialEnd = p.WillContinueAtTrialEnd,
            .RecurringBasePrice = p.RecurringBasePrice,
            .SubscriptionPlanLength = p.SubscriptionPlanLength,
            .SubscriptionPlanType = p.SubscriptionPlanType,
            .SubscriptionTrialLength = p.SubscriptionTrialLength
        }

    End Operator

End Class

' This class is used to encrypt and decrypt data and to hash strings
Class Cryptography
    ''' <summary>
    ''' EncryptData and DecryptData both ask the password derivation for keySize \ 8 = 32 bytes, so
    ''' Rijndael runs with a 256-bit key.
    ''' </summary>
    Private Const keySize As Integer = 256
    ''' <summary>
    ''' One shared array serves as the IV in both directions, so data decrypts only with this same
    ''' array; its 16 bytes match RijndaelManaged's default 128-bit block.
    ''' </summary>
    Private Shared initVector As Byte() = New Byte(15) {} ' 16 bytes IV

    ''' <summary>
    ''' The key is derived from encryptionKey with no salt, so the same password gives the same key
    ''' on every call, which DecryptData relies on. With the default PKCS7 padding, output is the
    ''' input length rounded up to a multiple of 16, plus a full block when already aligned: 20
    ''' bytes give 32, and 16 bytes also give 32.
    ''' </summary>
    Public Shared Function EncryptData(data As String, encryptionKey As String) As Byte()
        Dim bytes As Byte() = data.GetBytes()
        Dim pwd As Byte() = New System.Security.Cryptography.PasswordDeriveBytes(encryptionKey, Nothing).GetBytes(keySize \ 8)

        Dim cipherBytes As Byte()
        Using encryptor = New System.Security.Cryptography.RijndaelManaged()
            encryptor.Mode = System.Security.Cryptography.CipherMode.CBC
            Using encryptTransform = encryptor.CreateEncryptor(pwd, initVector)
                Using ms As New IO.MemoryStream()
                    Using cs As New System.Security.Cryptography.CryptoStream(ms, encryptTransform, System.Security.Cryptography.CryptoStreamMode.Write)
                        Call cs.Write(bytes, 0, bytes.Length)

                        ' Writes the padded final block; reading ms before this would leave that
                        ' block out of cipherBytes.
                        Call cs.FlushFinalBlock()
                        cipherBytes = ms.ToArray()
                    End Using

                End Using
            End Using
        End Using

        Return cipherBytes
    End Function
    ''' <summary>
    ''' Rebuilds the key with the same unsalted derivation and shared IV and decodes the result as
    ''' UTF-8, so text round-trips only when GetBytes produced UTF-8.
    ''' </summary>
    Public Shared Function DecryptData(data As Byte(), encryptionKey As String) As String
        Dim pwd As Byte() = New System.Security.Cryptography.PasswordDeriveBytes(encryptionKey, Nothing).GetBytes(keySize \ 8)

        Dim orig As String

        Using decryptor = New System.Security.Cryptography.RijndaelManaged()
            decryptor.Mode = System.Security.Cryptography.CipherMode.CBC
            Using decryptTransform = decryptor.CreateDecryptor(pwd, initVector)
                Using ms As New IO.MemoryStream(data)
                    Using cs As New System.Security.Cryptography.CryptoStream(ms, decryptTransform, System.Security.Cryptography.CryptoStreamMode.Read)
                        ' Padded ciphertext is never shorter than its plaintext, so data.Length
                        ' bytes always fit the result; decryptedCount marks how much of the buffer
                        ' holds text.
                        Dim plainBytes As Byte() = New Byte(data.Length - 1) {}
                        Dim decryptedCount As Integer = cs.Read(plainBytes, 0, plainBytes.Length)

                        orig = System.Text.Encoding.UTF8.GetString(plainBytes, 0, decryptedCount)
                    End Using

                End Using
            End Using
        End Using
        Return orig
    End Function
    Public Shared Function HashString(data As String) As String
        Return HashData(data.GetBytes())
    End Function
    ''' <summary>
    ''' Returns the MD5 digest of data rendered through AsHexString; HashString feeds it the bytes
    ''' from GetBytes, so equal strings give equal hashes.
    ''' </summary>
    Public Shared Function HashData(data As Byte()) As String
        Using md5Hash As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Return md5Hash.ComputeHash(data).AsHexString()
        End Using
    End Function
End Class

''' <summary>
''' The request methods in PaddleApi rethrow this type from their Try blocks instead of handing it
''' to the continuation.
''' </summary>
Public Class PaddleException
    Inherits Exception

    Public Sub New()

    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub


End Class
