''' <summary>
''' IP address dialog. It shows the selected row's IP and mask, which Form1 reads back after OK.
''' </summary>
Public Class Form2

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Form1 sets ipForForm2 and subnetForForm2 just before ShowDialog(Me).
        TextBox1.Text = CType(Me.Owner, Form1).ipForForm2
        TextBox2.Text = CType(Me.Owner, Form1).subnetForForm2

    End Sub

End Class
