''' <summary>
''' Asks for a typed airport or location ID, checks its length against a minimum set by
''' Form1.WhoCallsForm6, and stores it upper-cased in Form1.AirportID before closing. Load clears
''' that field, so a cancel leaves it empty.
''' </summary>
Public Class Form6

    Private Sub Form6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterToParent()
        Form1.AirportID = "" : Form1.AIPAirportName = ""
        TextBox1.Text = ""
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim AlertMessage As String
        Dim IDLengthMin As Integer

        ' COPA and COPY need at least 3 characters, OZLOC and CABrief at least 2; any other caller
        ' value makes the button do nothing.
        If Form1.WhoCallsForm6 = "COPA" Or Form1.WhoCallsForm6 = "COPY" Then
            IDLengthMin = 3
            AlertMessage = "An Airport ID must be greater than " & (IDLengthMin - 1).ToString & " characters and less then 8."
        ElseIf Form1.WhoCallsForm6 = "OZLOC" Or Form1.WhoCallsForm6 = "CABrief" Then
            IDLengthMin = 2
            AlertMessage = "A Location ID must be greater than " & (IDLengthMin - 1).ToString & " characters and less then 8."
        Else
            Exit Sub
        End If

        ' The maximum is 7 for every caller, so "YP" passes for OZLOC but is refused for COPA.
        If TextBox1.Text.Length < IDLengthMin Or TextBox1.Text.Length > 7 Then
            MsgBox(AlertMessage, MsgBoxStyle.OkOnly, "EFB Document Manager")

        Else

            Form1.AirportID = UCase(TextBox1.Text)
            Me.Close()

        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
