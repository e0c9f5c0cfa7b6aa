''' <summary>
''' Handles each finished page load in the shared browser window. It copies the page text into
''' Form1.RawString, then uses Form1.WhoCallsBrowsa and marker strings in that text to convert an
''' airport entry, accept NZ conditions, log on to NAIPS or open a briefing. The checks are separate
''' Ifs, so more than one can run for a page.
''' </summary>
Public Class Form8

    Public Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

        ' This is read from Form1.Browsa's browser and stored first, because every later test
        ' searches this text.
        Form1.RawString = Form1.Browsa.WebBrowser1.DocumentText

        If Form1.WhoCallsBrowsa = "US" Then

            Form1.Browsa.Text = "A/FD entry for " & Form1.AIPAirportName
            Form1.Browsa.Width = 1100
            Form1.Browsa.Height = 650
            Form1.Refresh()

            Form1.DLUS.US2EFB()

        End If

        If Form1.WhoCallsBrowsa = "COPA" Then

            Form1.Browsa.Text = "COPA 'Places to Fly' entry for " & Form1.AIPAirportName
            Form1.Browsa.Width = 900
            Form1.Browsa.Height = 650

            Form1.Refresh()

            CA.COPA2EFB()

        End If

        If Form1.WhoCallsBrowsa = "NZAIP" And InStr(1, Form1.RawString, "Welcome to AIP New Zealand") <> 0 And InStr(1, Form1.RawString, "CONDITIONS OF USE OF AIPNZ") <> 0 Then

            NZ.AgreeToConditions()

        End If

        ' A login page with no error message gets a logon attempt; when the error is shown, the
        ' next block reports it and closes rather than retrying.
        If (Form1.WhoCallsBrowsa = "NAIPSLocation" Or Form1.WhoCallsBrowsa = "NAIPSArea") And InStr(1, Form1.RawString, "NAIPS Login") <> 0 And InStr(1, Form1.RawString, "Invalid User Name or Password") = 0 Then

            Form3.LogonToNIS()

        End If

        If (Form1.WhoCallsBrowsa = "NAIPSLocation" Or Form1.WhoCallsBrowsa = "NAIPSArea") And InStr(1, Form1.RawString, "NAIPS Login") <> 0 And InStr(1, Form1.RawString, "Invalid User Name or Password") <> 0 Then

            MsgBox("NIS logon unsuccessful. Check credentials in File>Properties>WX", vbOKOnly, "EFB Document Manager")

            Form1.Browsa.Close()

        End If

        ' Reaching the home page means logon worked, so the window is shown and the requested
        ' briefing opened.
        If (Form1.WhoCallsBrowsa = "NAIPSLocation" Or Form1.WhoCallsBrowsa = "NAIPSArea") And InStr(1, Form1.RawString, "NAIPS Home Page") <> 0 Then

            Form1.Browsa.Show()

            If Form1.WhoCallsBrowsa = "NAIPSArea" Then
                Form3.BrowseAreaBriefing()
            ElseIf Form1.WhoCallsBrowsa = "NAIPSLocation" Then
                Form3.BrowseLocationBriefing()
            End If

        End If

    End Sub

End Class
