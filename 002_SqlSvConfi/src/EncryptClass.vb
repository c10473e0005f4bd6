Imports System
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.IO

Public Class EncryptClass

  ''' <summary>
  ''' Only the UTF-8 bytes of this string are used: both EncryptString and DecryptString derive the
  ''' DES key and IV from them the same way, so changing it makes every previously stored ciphertext
  ''' undecryptable.
  ''' </summary>
  Dim _Key As String = "<encryption-key>"

  Public Function EncryptString(ByVal Expression As String) As Byte()
    Dim raw() As Byte = System.Text.Encoding.UTF8.GetBytes(Expression)

    Dim des As New DESCryptoServiceProvider
    Dim eKey() As Byte = System.Text.Encoding.UTF8.GetBytes(_Key)
    ' Key and IV both come from the same bytes through ResizeBytesArray, so with DES's 8-byte key
    ' and 8-byte IV the two end up identical.
    des.Key = ResizeBytesArray(eKey, des.Key.Length)
    des.IV = ResizeBytesArray(eKey, des.IV.Length)
    Dim msEncrypt As New MemoryStream()
    Dim encrypto As ICryptoTransform = des.CreateEncryptor()
    Dim csEncrypt As New CryptoStream(msEncrypt, encrypto, CryptoStreamMode.Write)
    csEncrypt.Write(raw, 0, raw.Length)
    ' FlushFinalBlock writes the padded last block, so ToArray must come after it or the output
    ' would lack that block.
    csEncrypt.FlushFinalBlock()
    Dim convText() As Byte = msEncrypt.ToArray
    csEncrypt.Close()
    msEncrypt.Close()

    Return convText

  End Function

  Public Function DecryptString(ByVal Expression() As Byte) As String
    Dim des As New DESCryptoServiceProvider
    Dim eKey() As Byte = System.Text.Encoding.UTF8.GetBytes(_Key)
    des.Key = ResizeBytesArray(eKey, des.Key.Length)
    des.IV = ResizeBytesArray(eKey, des.IV.Length)
    Dim msDecrypt As New MemoryStream(Expression)
    Dim decrypt As ICryptoTransform = des.CreateDecryptor()
    Dim csDecrypt As New CryptoStream(msDecrypt, decrypt, CryptoStreamMode.Read)
    Dim srDecrypt As New StreamReader(csDecrypt, System.Text.Encoding.UTF8)
    ' A wrong key or a corrupted final block surfaces as an exception while reading here;
    ' StartCheck treats that exception as tampering.
    Dim convText As String = srDecrypt.ReadToEnd
    srDecrypt.Close()
    csDecrypt.Close()
    msDecrypt.Close()

    Return convText

  End Function

  ''' <summary>
  ''' Shorter input is zero-padded to newSize, while longer input is folded in with XOR, cycling
  ''' over the positions; for example, 10 bytes into 8 gives bytes 0 to 7, with byte 8 XORed into
  ''' position 0 and byte 9 into position 1.
  ''' </summary>
  Private Function ResizeBytesArray(ByVal bytes() As Byte, ByVal newSize As Integer) As Byte()
    Dim newBytes(newSize - 1) As Byte
    Dim i As Integer, j As Integer, cnt As Integer

    If bytes.Length <= newSize Then
      For i = 0 To bytes.Length - 1
        newBytes(i) = bytes(i)
      Next
    Else
      cnt = 0
      For j = 0 To bytes.Length - 1
        newBytes(cnt) = newBytes(cnt) Xor bytes(j)
        cnt += 1
        If cnt >= newBytes.Length Then
          cnt = 0
        End If
      Next
    End If

    Return newBytes

  End Function

End Class
