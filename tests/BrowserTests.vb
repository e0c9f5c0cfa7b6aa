Imports WindowsApplication1

' The browser jobs, through the stand-in engine and the stand-in web server.
Public Class BrowserTests
    ''' <summary>
    ''' Waits for the file and then reads it whole. WaitFor pumps the job's UI thread while it
    ''' waits, so a page still loading can finish and write the file. If the file is missing after
    ''' 20 seconds, the test fails with "timed out".
    ''' </summary>
    Shared Function Saved(ByVal folder As String, ByVal name As String) As String
        Dialogs.WaitFor(Function() File.Exists(Host.Efb(folder & "/" & name)))
        Return File.ReadAllText(Host.Efb(folder & "/" & name))
    End Function

    ''' <summary>
    ''' These are the command-line arguments that Host.Start passes: airport ID, airport name, then
    ''' FIR. Jobs save into a folder named ID_NAME, for example YSSY_SYDNEY.
    ''' </summary>
    ReadOnly Sydney() As String = {"YSSY", "SYDNEY", "YMMM"}
    ReadOnly Ottawa() As String = {"CYOW", "OTTAWA", "CZUL"}

    <Fact>
    Public Sub NaipsLocationBriefingIsSaved()
        Host.Install()
        Dim text As String = ""
        ' Button6 saves the location briefing. Its file name ends with today's UTC date as yyMMdd:
        ' two digits each for year, month and day.
        Dialogs.Airport(Of Form3)(Sydney, Sub(au)
                                  au.Button6.PerformClick()
                                  text = Saved("YSSY_SYDNEY", "YSSY_Location Briefing " & Date.UtcNow.ToString("yyMMdd") & ".txt")
                              End Sub)
        ' The heading, the NOTAM section title and the first NOTAM must follow one another,
        ' separated by CRLF line breaks.
        Assert.Contains("LOCATION BRIEFING YSSY" & vbCrLf & "NOTAM" & vbCrLf & "YSSY RWY 07/25", text)
        Assert.Contains("METAR YSSY", text)
    End Sub

    <Fact>
    Public Sub NaipsLogonWithAWrongPasswordIsReported()
        ' Passing "wrong" stores that text as ASAPassword in the registry, so the logon is
        ' refused.
        Host.Install("wrong")
        Dim d = Dialogs.Airport(Of Form3)(Sydney, Sub(au)
                                          au.Button6.PerformClick()
                                          ' Nothing is saved in this case, so the job waits
                                          ' instead for the main window's Browsa control to be
                                          ' disposed. Meanwhile Dialogs records the message box.
                                          Dialogs.WaitFor(Function() Host.MainWindow().Browsa.IsDisposed)
                                      End Sub)
        Assert.Equal("NIS logon unsuccessful. Check credentials in File>Properties>WX", d.Last)
        ' Directory.GetFiles needs the folder to exist; Host.Start makes it for the airport. Here
        ' the folder must hold no file.
        Assert.Empty(Directory.GetFiles(Host.Efb("YSSY_SYDNEY")))
    End Sub

    <Fact>
    Public Sub NaipsAreaBriefingIsSavedTwiceAndLeavesOutWhatIsUnticked()
        Host.Install()
        Dim name = "Area20 Briefing " & Date.UtcNow.ToString("yyMMdd") & ".txt"
        Dim text As String = ""
        Dialogs.Airport(Of Form3)(Sydney, Sub(au)
                                  au.GetNOTAM.Checked = False
                                  au.Button7.PerformClick()
                                  text = Saved("YSSY_SYDNEY", name)
                              End Sub)
        ' The area briefing is written twice with the same text: once into the airport folder and
        ' once into "_Area Briefings".
        Assert.Equal(text, File.ReadAllText(Host.Efb("_Area Briefings/" & name)))
        Assert.Contains("AREA 20 BRIEFING" & vbCrLf & "MET" & vbCrLf & "METAR YSSY", text)
        Assert.Contains("METAR YSBK", text)
        Assert.DoesNotContain("NOTAM", text)
        ' With no airport, picked after a location briefing: the shared file alone, holding it once.
        Host.Install()
        ' Each modal window takes the next answer as it opens. Form2 clicks Button1 and opens
        ' Form3. The two strings then answer, in turn, the pick window and the entry window that
        ' the Form3 jobs open.
        Dialogs.Run(Sub() Host.Start().Button1.PerformClick(),
                    Dialogs.Window(Of Form2)(Sub(r) r.Button1.PerformClick()),
                    Dialogs.Window(Of Form3)(Sub(au)
                                                 au.Button6.PerformClick()
                                                 ' Waiting for the location briefing file makes the
                                                 ' area briefing start only after it has been saved.
                                                 Saved("YSSY_SYDNEY", "YSSY_Location Briefing " & Date.UtcNow.ToString("yyMMdd") & ".txt")
                                                 au.Button7.PerformClick()
                                                 text = Saved("_Area Briefings", "Area30 Briefing " & Date.UtcNow.ToString("yyMMdd") & ".txt")
                                             End Sub), "(YSSY)", "30")
        ' Split gives one more part than there are matches, so a single heading gives two parts,
        ' and 2 - 1 = 1.
        Assert.Equal(1, Split(text, "AREA 30 BRIEFING").Length - 1)
        ' With an empty airport ID and name, the folder would be named "_". No such folder may be
        ' made.
        Assert.False(Directory.Exists(Host.Efb("_")))
        ' The airport folder keeps only the location briefing; the area briefing goes only to the
        ' shared folder.
        Assert.Single(Directory.GetFiles(Host.Efb("YSSY_SYDNEY")))
    End Sub

    <Fact>
    Public Sub AfdPageIsSavedWithTheCycle()
        Host.Install()
        Dim text As String = ""
        Dialogs.Airport(Of US)({"BOS", "BOSTON", "KZBW"}, Sub(us)
                                                  us.Button1.PerformClick()
                                                  ' USDateStr is read after the click, so the expected
                                                  ' name uses the value the job held when it saved.
                                                  text = Saved("BOS_BOSTON", "BOS_AFDdata" & us.USDateStr & ".htm")
                                              End Sub)
        Assert.Contains("GENERAL EDWARD LAWRENCE LOGAN INTL", text)
        ' The saved page must leave out the site's menu and run to its closing html tag.
        Assert.DoesNotContain("Menu", text)
        Assert.EndsWith("</html>", text)
    End Sub

    <Fact>
    Public Sub CopaPageIsSaved()
        Host.Install()
        Dim text As String = ""
        Dialogs.Airport(Of CA)(Ottawa, Sub(ca)
                               ca.Button1.PerformClick()
                               ' The COPA file name carries no date, unlike the briefing files.
                               text = Saved("CYOW_OTTAWA", "CYOW_COPA.htm")
                           End Sub)
        Assert.Contains("<table width=""600""><tr><td>CYOW - OTTAWA/MACDONALD-CARTIER INTL", text)
        Assert.DoesNotContain("Members' airport guide", text)
    End Sub

    <Fact>
    Public Sub AwwsNotamBulletinIsSavedAsTextAndPage()
        Host.Install()
        ' AWWS bulletin names use the UTC date as yyyyMMdd, where the NAIPS names use yyMMdd.
        Dim name = "CYOW_NOTAM Bulletin " & Date.UtcNow.ToString("yyyyMMdd")
        Dim text As String = "", page As String = ""
        Dialogs.Airport(Of CA)(Ottawa, Sub(ca)
                               ca.Button2.PerformClick()
                               ' One click of Button2 writes both an .htm page and a .txt file
                               ' under the same base name.
                               page = Saved("CYOW_OTTAWA", name & ".htm")
                               text = Saved("CYOW_OTTAWA", name & ".txt")
                           End Sub)
        ' The text form is laid out as: station line, "Aerodrome NOTAM file", a blank line, then
        ' the NOTAMs. A separate FIR section follows for CZUL.
        Assert.Contains("CYOW OTTAWA/MACDONALD-CARTIER INTL" & vbCrLf & "Aerodrome NOTAM file" & vbCrLf & vbCrLf & "CYOW RWY 07/25 CLSD EXC TAX", text)
        Assert.Contains(vbCrLf & "CZUL" & vbCrLf & "FIR NOTAM file" & vbCrLf, text)
        Assert.Contains("CYUL ILS RWY 24R U/S", text)
        Assert.StartsWith("<p>Briefing issued: ", page)
        Assert.Contains("<pre>&nbsp;CYRO TWY A CLSD</pre>", page)
        Assert.DoesNotContain("EndEditable", page)
    End Sub

    <Fact>
    Public Sub AwwsMetarTafIsSavedStandardOrPlain()
        Host.Install()
        Dim name = "CYOW_MET Bulletin " & Date.UtcNow.ToString("yyyyMMdd") & ".htm"
        Dim standard As String = "", plain As String = ""
        Dialogs.Airport(Of CA)(Ottawa, Sub(ca)
                               ca.Button4.PerformClick()
                               standard = Saved("CYOW_OTTAWA", name)
                               ' The first file is deleted so that the second Saved waits for the
                               ' new file instead of returning the old one at once.
                               File.Delete(Host.Efb("CYOW_OTTAWA/" & name))
                               ' RadioButton2 switches the MET bulletin to its plain-language
                               ' form.
                               ca.RadioButton2.Checked = True
                               ca.Button4.PerformClick()
                               plain = Saved("CYOW_OTTAWA", name)
                           End Sub)
        Assert.StartsWith("Request Generated", standard)
        Assert.Contains("<pre>CYOW 152300Z 27012KT 15SM FEW030 M05/M10 A2992", standard)
        Assert.Contains("wind 270 degrees at 12 knots", plain)
        Assert.DoesNotContain("Horloge", plain)
    End Sub
End Class
