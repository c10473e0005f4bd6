''' <summary>
''' Password box that masks its content: a non-empty value set through Text shows fifteen mask
''' characters whatever its length, while Text returns the real value, and typing replaces that
''' value with the box's content.
''' </summary>
Public Class PasswordTextBox
    Inherits TextBox

    Private _Text As String = ""

    Public Sub New()

        Me.PasswordChar = "*"
        MyBase.Text = ""

    End Sub

    Public Overrides Property Text() As String
        Set(ByVal value As String)

            If value = "" Then
                MyBase.Text = ""
            Else
                MyBase.Text = New String(Me.PasswordChar, 15)
            End If

            _Text = value

        End Set
        Get
            Return _Text
        End Get
    End Property

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        _Text = MyBase.Text
        MyBase.OnTextChanged(e)
    End Sub

End Class
