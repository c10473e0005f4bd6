Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32

Public Class RegistryClass

  ''' <summary>
  ''' Every key is opened under this path in HKEY_CURRENT_USER, ending in the assembly name, and
  ''' each keyname argument is appended after a backslash.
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
    _ReadRegKey = Registry.CurrentUser.OpenSubKey( _
                       _DefaultSubKey + "\" + keyname)

    ' OpenSubKey gives Nothing for a missing key, so the caller's default comes back instead of an
    ' error; a missing value under an existing key also yields the default, through GetValue's
    ' second argument.
    If _ReadRegKey Is Nothing Then
      Return defaultValue
    End If

    ' 値を取得する
    Dim Value As Object = _ReadRegKey.GetValue(name, defaultValue)

    ' 閉じる
    _ReadRegKey.Close()

    Return Value

  End Function

  ''' <summary>
  ''' CreateSubKey opens the key or creates it along with any missing parents, so a write needs no
  ''' prior setup.
  ''' </summary>
  Public Sub SetValue(ByVal keyname As String, _
                      ByVal name As String, ByVal value As Object)
    ' 指定されたレジストリキーを開く
    _WriteRegKey = Registry.CurrentUser.CreateSubKey(_DefaultSubKey + "\" + keyname)

    ' 値を設定する
    _WriteRegKey.SetValue(name, value)

    ' 閉じる
    _WriteRegKey.Close()

  End Sub

  Public Function GetSubKeyNames(ByVal keyname As String) As String()
    ' 指定されたレジストリキーを開く
    _ReadRegKey = Registry.CurrentUser.OpenSubKey(_DefaultSubKey + "\" + keyname)

    If _ReadRegKey Is Nothing Then
      ' An empty array (upper bound -1) is returned rather than Nothing, so callers can test
      ' Length directly.
      Return New String(-1) {}
    End If

    ' 値を取得する
    Dim SubKeyNames() As String = _ReadRegKey.GetSubKeyNames()

    ' 閉じる
    _ReadRegKey.Close()

    Return SubKeyNames

  End Function

End Class
