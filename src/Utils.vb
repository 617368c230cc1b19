' Handles licence codes. PCode parses an 18-character product code written in a 24-character
' alphabet into a product byte, two 32-bit keys and an XOR check byte; VerifyCode ties the second
' key to a SHA1 hash of the first key and the product. RCode builds a 23-digit registration code
' from the product key plus XOR checksums of the licensee name and machine properties read from
' the registry and the first Ethernet adapter. Its Verify accepts either that exact code or a
' reordered layout that checks product, key, name and system only. ACode checks an activation code
' as an RSA PKCS#1 SHA1 signature over the registration code text.
Imports System.Text
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Globalization

' ****************************************************************************************************
' This class provides product code information to console program for version 1.10 and later
Friend Class PCode
  Private _Product As Byte
  Private _Key1 As UInt32
  Private _Key2 As UInt32
  Private _CRC As Byte
  Private _IsCrcOk As Boolean

  Friend Sub New(ByVal value As String)
    ' Parsing failures are recorded in IsCrcOk rather than thrown for the caught exception types.
    _IsCrcOk = ParseCode(value)
  End Sub

  Friend ReadOnly Property IsCrcOk As Boolean
    Get
      Return _IsCrcOk
    End Get
  End Property 'Is CRC Ok

  Friend ReadOnly Property Product As Byte
    Get
      Return _Product
    End Get
  End Property 'Product

  Friend ReadOnly Property Key As UInt32
    Get
      ' Only the first key is exposed; the second is used solely by VerifyCode.
      Return _Key1
    End Get
  End Property

  Private Function ParseCode(ByVal code As String) As Boolean
    ' VB's Trim turns Nothing into an empty string, so a null code is rejected here without a
    ' NullReferenceException.
    If String.IsNullOrEmpty(Trim(code)) Then Return False

    code = code.Replace("-", "")
    ' After dashes are removed the layout is 2 product digits, 7 digits for each key and 2 check
    ' digits.
    If code.Length <> 18 Then Return False

    Try
      ' Two digits can reach 575, so CByte can overflow; that is caught and the parse returns
      ' False.
      _Product = CByte(Base32ToDec(code.Substring(0, 2)))
      ' Seven digits can reach 24^7 - 1, which exceeds UInt32.MaxValue; CUInt inside Base32ToDec
      ' then throws OverflowException, which is caught.
      _Key1 = Base32ToDec(code.Substring(2, 7))
      _Key2 = Base32ToDec(code.Substring(9, 7))
      _CRC = CByte(Base32ToDec(code.Substring(16, 2)))

      ' The check byte must equal the XOR of the first 16 characters.
      Return _CRC = CalcCRC(code)
    Catch e As ArgumentException
    Catch e As OverflowException
    Catch e As NullReferenceException
    End Try

    Return False
  End Function

  Friend Function VerifyCode() As Boolean
    If Not _IsCrcOk Then Return False

    ' Calculate Key2
    Dim bytes As Byte() = BitConverter.GetBytes(_Key1)
    ' ReDim Preserve grows the array from 4 to 5 elements so the product byte can be appended.
    ReDim Preserve bytes(4)
    bytes(4) = _Product

    Dim sha1 As New SHA1CryptoServiceProvider
    Try
      Dim bkey() As Byte = sha1.ComputeHash(bytes)
      ' bkey maybe longer than Key2, so compare bytes array to key2 bytes...
      If BitConverter.ToUInt32(bkey, 1) <> _Key2 Then Return False
    Finally
      sha1.Dispose()
    End Try

    Return True
  End Function

  ' ====================================================================================================
  Private Shared Function CalcCRC(ByVal value As String) As Byte
    If value Is Nothing Then Return 0

    ' ParseCode calls this only after the length check, so the input always has 18 characters and
    ' the XOR covers 16 of them.
    Dim bytes() As Byte = Encoding.ASCII.GetBytes(value.Substring(0, value.Length - 2).Replace("-", ""))
    Dim crc As Byte = 0
    For n As Integer = 0 To bytes.Length - 1
      crc = crc Xor bytes(n)
    Next

    Return crc
  End Function

  Private Shared Function Base32ToDec(ByVal value As String) As UInt32
    Const Digits As String = "2346789BCDFGHJKMPQRTVWXY"
    Dim result As UInt32 = 0
    For n As Integer = 0 To value.Length - 1
      ' Digits are read most significant first. Example: "32" gives index 1 and then index 0, so
      ' 1*24+0 = 24.
      result = CUInt(result * Digits.Length)
      result = CUInt(result + Digits.IndexOf(value.Chars(n)))
    Next

    Return result
  End Function

End Class

' ****************************************************************************************************
' This class provides RCode information to console program for version 1.0 and 1.05
' RCode information versions 1.0 and 1.05 should work on 32 bit OS but there could be
' issues on 64 bit OS.
' The issues of RCode calculation on 64 bit OS have been solved in version 1.10 and later
Friend NotInheritable Class RCode
  Private Sub New()
  End Sub

  Private Shared ReadOnly Property Processor() As String
    Get
      ' The default covers a missing value and the Nothing check covers a missing key, so callers
      ' always get a string.
      Dim value As String = CStr(Registry.GetValue(
        "HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0",
        "ProcessorNameString", ""))
      If value Is Nothing Then value = String.Empty
      Return value
    End Get
  End Property

  Private Shared ReadOnly Property System() As String
    Get
      Dim value As String = CStr(Registry.GetValue(
        "HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\BIOS",
        "SystemProductName", ""))
      If value Is Nothing Then value = String.Empty
      Return value
    End Get
  End Property

  ''' <summary>
  ''' Returns the first Ethernet adapter's address, or Nothing when none is found or enumeration
  ''' fails; CalcCRC turns Nothing into 0.
  ''' </summary>
  Private Shared ReadOnly Property MacAddress() As Byte()
    Get
      Dim interfaces() As NetworkInterface
      Try
        interfaces = NetworkInterface.GetAllNetworkInterfaces()
      Catch e As NetworkInformationException
        Return Nothing
      End Try

      If interfaces Is Nothing OrElse interfaces.Length < 1 Then Return Nothing

      For Each ni As NetworkInterface In interfaces
        If ni.NetworkInterfaceType = NetworkInterfaceType.Ethernet Then
          Dim address As PhysicalAddress = ni.GetPhysicalAddress()
          Return address.GetAddressBytes()
        End If
      Next

      Return Nothing
    End Get
  End Property

  Friend Shared Function Code(ByVal productCode As String, ByVal Licensee As String) As String
    ' We don't make any verification of the code here 
    Dim productCodeInfo As New PCode(productCode)
    Dim bytes() As Byte = BitConverter.GetBytes(productCodeInfo.Key)
    ' Byte layout: key bytes 0-1, licensee check, processor check, key bytes 2-3, system check,
    ' MAC check.
    Dim RCodeBytes(7) As Byte
    RCodeBytes(0) = bytes(0)
    RCodeBytes(1) = bytes(1)
    RCodeBytes(2) = CalcCRC(Licensee)
    RCodeBytes(3) = CalcCRC(Processor)
    RCodeBytes(4) = bytes(2)
    RCodeBytes(5) = bytes(3)
    RCodeBytes(6) = CalcCRC(System)
    RCodeBytes(7) = CalcCRC(MacAddress)

    Dim productText As String
    ' Example: product 7 gives "007", followed by two zero-padded 10-digit numbers, 23 digits in
    ' all.
    productText = productCodeInfo.Product.ToString(CultureInfo.InvariantCulture).PadLeft(3, "0"c)
    Dim firstPart As String
    firstPart = BitConverter.ToUInt32(RCodeBytes, 0).ToString(CultureInfo.InvariantCulture).PadLeft(10, "0"c)
    Dim secondPart As String
    secondPart = BitConverter.ToUInt32(RCodeBytes, 4).ToString(CultureInfo.InvariantCulture).PadLeft(10, "0"c)

    ' Dashes are inserted from the highest offset down so earlier offsets stay valid, giving
    ' groups of 5-5-5-5-3.
    Return (productText & firstPart & secondPart).Insert(20, "-").Insert(15, "-").Insert(10, "-").Insert(5, "-")
  End Function

  Public Shared Function Verify(ByVal productCode As String, ByVal regCode As String, ByVal Licensee As String) As Boolean
    Try
      ' Backward compatibility, newer version format post the key2 instead of message
      If Code(productCode, Licensee) = regCode Then Return True

      regCode = regCode.Replace("-", "")
      Dim productId As Byte = Byte.Parse(regCode.Substring(0, 3), CultureInfo.InvariantCulture)
      ' Digits 3-12 and 13-22 are read as the two 32-bit halves, in the opposite order to how Code
      ' writes them.
      Dim key2 As UInt32 = UInt32.Parse(regCode.Substring(3, 10), CultureInfo.InvariantCulture)
      Dim key1 As UInt32 = UInt32.Parse(regCode.Substring(13, 10), CultureInfo.InvariantCulture)

      ' Get data from regCode to compare
      Dim bytes1() As Byte = BitConverter.GetBytes(key2)
      Dim bytes2() As Byte = BitConverter.GetBytes(key1)
      ' nameCRC and sysCRC sit where Code places the licensee and system checksums; the processor
      ' and MAC bytes are overwritten or ignored, so this path does not compare them.
      Dim nameCRC As Byte = bytes1(2)
      Dim sysCRC As Byte = bytes2(2)
      bytes1(2) = bytes2(0)
      bytes1(3) = bytes2(1)
      Dim keyValue As UInt32 = BitConverter.ToUInt32(bytes1, 0)

      ' Get data calculated from RegInfoCode to compare
      Dim productCodeInfo As New PCode(productCode)

      ' Compare
      Dim value As Integer = 0
      ' Each match sets its own bit, so the total reaches 15 only when all four comparisons
      ' succeed.
      value += If(productId = productCodeInfo.Product, 1, 0)
      value += If(keyValue = productCodeInfo.Key, 2, 0)
      value += If(nameCRC = CalcCRC(Licensee), 4, 0)
      value += If(sysCRC = CalcCRC(System), 8, 0)

      Return (value = 15)
    Catch e As ArgumentException
    Catch e As NullReferenceException
    Catch e As InvalidCastException
    End Try

    Return False
  End Function

  Private Shared Function CalcCRC(ByVal s As String) As Byte
    If s Is Nothing Then Return 0

    ' Spaces are removed before the XOR, so "A B" and "AB" give the same check byte.
    Dim bytes() As Byte = Encoding.ASCII.GetBytes(s.Replace(" ", ""))
    Dim crc As Byte = 0
    For n As Integer = 0 To bytes.Length - 1
      crc = crc Xor bytes(n)
    Next

    Return crc
  End Function

  Private Shared Function CalcCRC(ByVal bytes() As Byte) As Byte
    Dim crc As Byte = 0
    If bytes Is Nothing Then Return crc

    For n As Integer = 0 To bytes.Length - 1
      crc = crc Xor bytes(n)
    Next

    Return crc
  End Function

End Class

Friend NotInheritable Class ACode
  Private Sub New()
    'Do nothing
  End Sub

  ''' <summary>
  ''' Hashes the ASCII registration code with SHA1 and verifies the base64 activation code as a
  ''' PKCS#1 signature under the embedded public key. Bad base64, a bad key or other crypto errors
  ''' return False.
  ''' </summary>
  Friend Shared Function Verify(ByVal regCode As String, ByVal actCode As String) As Boolean
    Try
      ' signature of regCode
      Const actPublicXmlKey As String = "<RSAKeyValue><Modulus>7o6uruuK/iBp1yv4PqXM6TgC6BwThrvW6mWrS73xcK4hmtRQiaKIPSyfDXc4blALHIyWivWSaLhfpxKLz281WJQpR0PJPZjEzOO0F8QHNhiHIo4te89Qi5egYowl5Y9rErKq/j28WBkjDw2VYt2s+mPYEI/tgN9NdpVyKZ9G1R8=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

      ' get signature of the regCode
      Dim bCode() As Byte = Encoding.ASCII.GetBytes(regCode)
      Dim sigBytes() As Byte

      Dim sha1 As New SHA1CryptoServiceProvider
      Try
        sigBytes = sha1.ComputeHash(bCode)
      Finally
        sha1.Dispose()
      End Try

      ' verify actcode matches
      Dim rsa As New RSACryptoServiceProvider
      Try
        rsa.FromXmlString(actPublicXmlKey)
        Dim deformatter As New RSAPKCS1SignatureDeformatter(rsa)
        deformatter.SetHashAlgorithm("SHA1")
        Dim sigB() As Byte
        sigB = Convert.FromBase64String(actCode)
        Return deformatter.VerifySignature(sigBytes, sigB)
      Finally
        rsa.Dispose()
      End Try
    Catch e As CryptographicException
    Catch e As ArgumentException
    Catch e As FormatException
    End Try

    Return False
  End Function

End Class
