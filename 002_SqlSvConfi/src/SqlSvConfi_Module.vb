''' <summary>
''' Holds the shared application-wide instances: the system class, two registry helpers, the
''' encryption helper and two SqlString objects.
''' </summary>
Friend Module SqlSvConfi_Module
#Region "##### コモンオブジェクト #####"
    Public SysClass As New SqlSvConfi_Class   'システムクラス
    Public RegEdit As New RegistryClass
    Public SysRegEdit As New SystemRegistryClass
    Public Encrypt As New EncryptClass
    Public SQL As New SqlString
    Public SQL2 As New SqlString
#End Region

#Region "##### ユーザー定義 #####"

#End Region
End Module
