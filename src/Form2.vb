''' <summary>
''' The region window, shown by Form1 when no airport came on the command line. Each button opens
''' the documents window of one region, as Form1 does for a command-line airport.
''' </summary>
Public Class Form2

    Public Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Form1.DLAust = New Form3
        Form1.DLAust.ShowDialog()
    End Sub

    Public Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Form1.DLNZ = New NZ
        Form1.DLNZ.ShowDialog()
    End Sub

    Public Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Form1.DLUS = New US
        Form1.DLUS.ShowDialog()
    End Sub

    Public Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Form1.DLCA = New CA
        Form1.DLCA.ShowDialog()
    End Sub

    Public Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Me.Close()
    End Sub
End Class
