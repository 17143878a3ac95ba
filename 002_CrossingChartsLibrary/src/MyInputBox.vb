' A modal prompt dialog with a text box and OK/Cancel buttons, opened through InputBox2. The
' language constructor relabels the buttons for English, and the caller gets the typed text on OK
' and an empty string otherwise.
Imports CrossingChartsLibrary

Public Class MyInputBox

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal language As LANGUAGE)
        Me.New()
        ' Only EN changes the captions; any other value keeps the designer's text.
        Select Case language
            Case LANGUAGE.EN
                OK_Button.Text = "Ok"
                Cancel_Button.Text = "Cancel"
        End Select

    End Sub

#End Region

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Public Shared Function InputBox2(ByVal language As LANGUAGE, ByVal prompt As String, ByVal title As String, Optional ByVal defaultResponse As String = "") As String
        Using i As New MyInputBox(language)
            i.Text = title
            i.Message.Text = prompt & ":"
            i.TextBox.Text = defaultResponse

            ' Cancel and closing the window both give a non-OK result, so they return the same
            ' empty string as OK with an empty box. The text is read before Using disposes the
            ' form.
            If i.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Return i.TextBox.Text
            Else
                Return ""
            End If
        End Using
    End Function


    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox.GotFocus
        ' Selecting all on focus lets typing replace the default response at once.
        TextBox.SelectAll()
    End Sub

End Class
