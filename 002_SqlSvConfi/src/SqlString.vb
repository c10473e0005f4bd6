Public Class SqlString
  Private _Sql As String

  Public Property GetSql() As String
    Get
      Return _Sql
    End Get
    Set(ByVal value As String)
      _Sql = value
    End Set
  End Property

  Public Sub Add(ByVal SqlString As String)
    _Sql += SqlString + vbCrLf
  End Sub
  Public Sub Sps(ByVal SqlString As String)
    _Sql = SqlString + vbCrLf
  End Sub
End Class
