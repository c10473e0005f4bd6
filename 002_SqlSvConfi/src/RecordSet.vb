''' <summary>
''' Gives a DataSet a record cursor over a single table whose name equals the data set name; the
''' constructor stores that name and OpenRecordSet fills a table of the same name. Every property
''' reads Tables(_TableName) at _RowIndex, which starts at 0 and runs from -1 (BOF) to Rows.Count
''' (EOF). MoveNext and MovePrevious throw when already at those ends, while MoveFirst and MoveLast
''' set the index directly.
''' </summary>
Public Class RecordSet
  Inherits System.Data.DataSet

  Dim _RowIndex As Integer = 0
  Dim _TableName As String = ""

  Public ReadOnly Property BOF() As Boolean
    Get
      If _RowIndex = -1 Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Public ReadOnly Property EOF() As Boolean
    Get
      ' Because EOF means index equals row count, an empty table is at EOF straight away (0 = 0).
      If _RowIndex = Tables(_TableName).Rows.Count Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Default Public Property Item(ByVal columnIndex As Integer) As Object
    Get
      Return Tables(_TableName).Rows(_RowIndex).Item(columnIndex)
    End Get
    Set(ByVal value As Object)
      Tables(_TableName).Rows(_RowIndex).Item(columnIndex) = value
    End Set
  End Property
  Default Public Property Item(ByVal columnName As String) As Object
    Get
      Return Tables(_TableName).Rows(_RowIndex).Item(columnName)
    End Get
    Set(ByVal value As Object)
      Tables(_TableName).Rows(_RowIndex).Item(columnName) = value
    End Set
  End Property

  Public ReadOnly Property ColumnName(ByVal index As Integer) As String
    Get
      Return Tables(_TableName).Columns(index).ColumnName
    End Get
  End Property

  Public ReadOnly Property RecordCount() As Integer
    Get
      Return Tables(_TableName).Rows.Count
    End Get
  End Property
  Public ReadOnly Property ColumnCount() As Integer
    Get
      ' With no rows, the count comes from the schema columns; otherwise it comes from the length
      ' of the first row's values.
      If Tables(_TableName).Rows.Count = 0 Then
        Return Tables(_TableName).Columns.Count
      Else
        Return Tables(_TableName).Rows(0).ItemArray.Length
      End If
    End Get
  End Property

  Public Sub New(ByVal dataSetName As String)
    MyBase.New(dataSetName)
    _TableName = dataSetName
  End Sub

  Public Sub MoveFirst()
    _RowIndex = 0
  End Sub

  Public Sub MovePrevious()
    If _RowIndex = -1 Then
      Throw New Exception("カレントレコードが存在しません。")
    End If
    _RowIndex -= 1
  End Sub

  Public Sub MoveNext()
    If _RowIndex = Tables(_TableName).Rows.Count Then
      Throw New Exception("カレントレコードが存在しません。")
    End If
    _RowIndex += 1
  End Sub

  Public Sub MoveLast()
    ' On an empty table this sets -1, which reads as BOF.
    _RowIndex = Tables(_TableName).Rows.Count - 1
  End Sub

End Class
