''' <summary>
''' Shows the columns of one database table in a grid. On load it sets a flat toolbar renderer and
''' calls ColumnDataSet. ColumnDataSet clears the grid, titles the form with catalog and table name,
''' opens the connection, switches to the catalog, reads one record per column through a SysClass
''' query, adds each as a grid row and closes the connection. Connection, CatalogName and TableName
''' are set by the caller, and ColumnDataSet can be called again to reload. RowPostPaint then draws
''' a key image on rows whose PrimaryKey cell holds 1.
''' </summary>
Public Class frmTableDesign

#Region " メンバー定義 "

#Region " データベース情報 "
    'データベース接続オブジェクト
    Private _SqlCn As SqlConnect
    Public Property Connection() As SqlConnect
        Get
            Return _SqlCn
        End Get
        Set(ByVal value As SqlConnect)
            _SqlCn = value
        End Set
    End Property

    'カタログ名
    Private _CatalogName As String
    Public Property CatalogName() As String
        Get
            Return _CatalogName
        End Get
        Set(ByVal value As String)
            _CatalogName = value
        End Set
    End Property

    'テーブル名
    Private _TableName As String
    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal value As String)
            _TableName = value
        End Set
    End Property
#End Region

#End Region

    'フォームロード
    Private Sub frmTableDesign_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '------------------------------------------------------------
        ' フォームロード
        '------------------------------------------------------------

        Dim oRenderer As New ToolStripProfessionalRenderer
        oRenderer.RoundedEdges = False

        'ツールストリップのレンダーにセット
        Me.ToolStrip.Renderer = oRenderer

        '//--------------------------------------------------
        '// データセット
        '//--------------------------------------------------
        Call ColumnDataSet()
    End Sub

    'データセット
    Public Sub ColumnDataSet()
        '------------------------------------------------------------
        '   データセット
        '------------------------------------------------------------

        If Me.Name="frmTableDesignSpecial" Then
            ' The prefix depends only on the form's Name, so a form instance named
            ' frmTableDesignSpecial reuses this code with a marked title.
            Me.Text = "スペシャル - "
        Else
            ' Resetting the title matters because it is appended to with &= below, and repeated
            ' calls would otherwise stack titles.
            Me.Text = ""
        End If
        '列データ消去
        dgvColumnData.Rows.Clear()

        'テーブル名が無ければ、終了
        If _CatalogName = "" Then
            ' In VB a Nothing string also equals "", so an unset catalog ends here with the grid
            ' empty and no query run.
            Exit Sub
        End If

        '//--------------------------------------------------
        '// フォームタイトル設定
        '//--------------------------------------------------
        Me.Text &= _CatalogName & " - " & _TableName

        'データベースオープン
        If _SqlCn.Open(Me) Then

            Try
                'カタログ変更
                _SqlCn.ChangeCatalog(_CatalogName)

                'レコードセットオープン
                Dim Rs As RecordSet
                ' The catalog switch above must come first, since the column query runs against
                ' whichever database is current.
                Rs = _SqlCn.OpenRecordSet(SysClass.GetColumnDataSQL(_SqlCn, _TableName))

                With Rs
                    Do While Not .EOF()
                        ' Slot order must match the grid's column order. Length, Int, Dec and
                        ' Digit are converted with CInt or CShort, so a non-numeric value throws
                        ' and lands in the general handler.
                        Dim RowData() As String = {"", "", "", "", ""}

                        '主キー区分
                        RowData(0) = .Item("PrimaryKey").ToString()

                        '列名セット
                        RowData(1) = .Item("ColumnName").ToString()

                        '"データ型 (int, char(n) など) "
                        RowData(2) = SysClass.GetDataType(.Item("TypeName").ToString(), CInt(.Item("Length").ToString()), CShort(.Item("Int").ToString()), CShort(.Item("Dec").ToString()), CShort(.Item("Digit").ToString()), .Item("UserTypeName").ToString())

                        'Null 可能
                        RowData(3) = .Item("Nullable").ToString()

                        '説明
                        RowData(4) = .Item("Comment").ToString()

                        dgvColumnData.Rows.Add(RowData)
                        .MoveNext()
                    Loop
                End With

                Rs.Dispose()
                _SqlCn.Close()

            Catch Ex As SqlClient.SqlException
                ' Each handler closes the connection itself, because the Close after the loop is
                ' skipped once an exception is thrown.
                _SqlCn.Close()
                SysClass.ErrorMessageBox(Me, "テーブルの情報を取得できません。", Ex)
            Catch Ex As Exception
                _SqlCn.Close()
                MessageBox.Show(Ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

        '//--------------------------------------------------
        '// 説明列の文字をすべて表示（幅を広げる）
        '//--------------------------------------------------
        dgvColumnData.AutoResizeColumn(4, DataGridViewAutoSizeColumnMode.DisplayedCells)
    End Sub

#Region " 列ヘッダー欄へカギマーク描画 "
    Private Sub dgvColumnData_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgvColumnData.RowPostPaint
        ' The cell holds the query's text, and VB's loose comparison lets "1" match 1.
        If Me.dgvColumnData.Rows(e.RowIndex).Cells("PrimaryKey").Value = 1 Then
            ' The 16 by 16 icon sits 12 pixels in from the row's left edge, at the row's top.
            e.Graphics.DrawImage(Me.ImageList.Images("PrimaryKey"), New RectangleF(e.RowBounds.Location.X + 12, e.RowBounds.Location.Y, 16, 16))
        End If
    End Sub
#End Region

End Class
