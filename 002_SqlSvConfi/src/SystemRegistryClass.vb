Imports System.Windows.Forms
Imports Microsoft.Win32

Public Class SystemRegistryClass

  ''' <summary>
  ''' This is the same path as RegistryClass but under HKEY_LOCAL_MACHINE, so it is shared by all
  ''' users; StartCheck keeps System and UserInfo here.
  ''' </summary>
  Private _DefaultSubKey As String = "Software\Mideren\" + My.Application.Info.AssemblyName

  Public ReadOnly Property DefaultSubKey() As String
    Get
      Return _DefaultSubKey
    End Get
  End Property

  Dim _WriteRegKey As RegistryKey
  Dim _ReadRegKey As RegistryKey

  Public Function GetValue(ByVal keyname As String, _
                           ByVal name As String, ByVal defaultValue As Object) As Object
    ' 指定されたレジストリキーを開く
    _ReadRegKey = Registry.LocalMachine.OpenSubKey( _
                       _DefaultSubKey + "\" + keyname)

    ' OpenSubKey gives Nothing for a missing key, so the caller's default comes back instead of an
    ' error, as it also does for a missing value.
    If _ReadRegKey Is Nothing Then
      Return defaultValue
    End If

    ' 値を取得する
    Return _ReadRegKey.GetValue(name, defaultValue)

  End Function

  Public Sub SetValue(ByVal keyname As String, _
                      ByVal name As String, ByVal value As Object)
    ' 指定されたレジストリキーを開く
    _WriteRegKey = Registry.LocalMachine.CreateSubKey(_DefaultSubKey + "\" + keyname)

    ' 値を設定する
    _WriteRegKey.SetValue(name, value)

    ' 閉じる
    _WriteRegKey.Close()

  End Sub

  Public Function GetSubKeyNames(ByVal keyname As String) As String()

    ' 指定されたレジストリキーを開く
    _ReadRegKey = Registry.LocalMachine.OpenSubKey(_DefaultSubKey + "\" + keyname)

    If _ReadRegKey Is Nothing Then
      ' An empty array rather than Nothing lets StartCheck read Length, and a missing product key
      ' then counts as zero subkeys.
      Return New String(-1) {}
    End If

    ' 値を取得する
    Return _ReadRegKey.GetSubKeyNames()

  End Function

End Class
