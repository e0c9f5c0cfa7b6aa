Imports System.Net
Imports WindowsApplication1

' The download jobs, through the stand-in web server that test.sh starts as the web proxy.
Public Class OnlineTests
    ' The server's Australian cycle dates: the one in force, then the next.
    Shared Function AustralianCycles() As Date()
        ' Reads the cycle dates file from the web server the tests go through, split into lines at
        ' CRLF.
        Dim lines = New WebClient().DownloadString("http://navfarm.pocketfms.com/EFBManager/cycledates.txt").Split({vbCrLf}, StringSplitOptions.None)
        ' Takes the lines after "***AS" up to the next line that starts with "***". Each line is
        ' parsed in the invariant culture, as M/d/yyyy like the lines written at 572.
        Dim dates = lines.SkipWhile(Function(l) l <> "***AS").Skip(1).TakeWhile(Function(l) Not l.StartsWith("***")) _
                         .Select(Function(l) Date.Parse(l, Globalization.CultureInfo.InvariantCulture)).ToList()
        ' The cycle in force is the latest date on or before today, and the next is the earliest
        ' date after today. Last and First throw if no date matches.
        Return {dates.Last(Function(d) d <= Date.Today), dates.First(Function(d) d > Date.Today)}
    End Function

    <Fact>
    Public Sub OnlineDocumentsFetchesTheCycleIndexWhenMissingOrOld()
        Host.Install()
        ' With no index saved, opening Online Documents downloads cycleindex into the index
        ' folder. Form2 is answered with an assertion and then closed.
        Dialogs.Run(Sub() Host.Start().Button1.PerformClick(), Dialogs.Window(Of Form2)(Sub(r) Assert.True(r.Visible)))
        Assert.StartsWith("Cycle dates", File.ReadAllText(Host.Index() & "cycleindex"))
        ' The content is replaced by "kept". A recent index is not downloaded again, so the marker
        ' survives.
        File.WriteAllText(Host.Index() & "cycleindex", "kept")
        Dialogs.Run(Sub() Host.Start().Button1.PerformClick())
        Assert.Equal("kept", File.ReadAllText(Host.Index() & "cycleindex"))
        ' 505 hours is 21 days and 1 hour, old enough that the next start fetches the index again
        ' and overwrites the marker.
        File.SetLastWriteTime(Host.Index() & "cycleindex", Date.Now.AddHours(-505))
        Dialogs.Run(Sub() Host.Start().Button1.PerformClick())
        Assert.StartsWith("Cycle dates", File.ReadAllText(Host.Index() & "cycleindex"))
    End Sub

    <Fact>
    Public Sub AustraliaForAnAirportChecksItsEntries()
        Host.Install()
        ' Given only three arguments there is no web address, so Button5 names none. The ERSA and
        ' DAP entries are found for YSSY.
        Dialogs.Airport(Of Form3)({"YSSY", "SYDNEY", "YMMM"}, Sub(au)
                                                                  Assert.Equal("ERSA FAC listing for YSSY", au.Button2.Text)
                                                                  Assert.Equal("DAP Aerodrome Chart for YSSY", au.Button1.Text)
                                                                  Assert.Equal("NAIPS Area 20 Briefing", au.Button7.Text)
                                                                  Assert.Equal("No known Web page for YSSY", au.Button5.Text)
                                                              End Sub)
        ' YSCN has no DAP chart entry, so Button1 says so and stays off.
        Dialogs.Airport(Of Form3)({"YSCN", "CAMDEN", "YMMM"}, Sub(au)
                                                                  Assert.Equal("YSCN doesn't have a DAP Aerodrome Chart", au.Button1.Text)
                                                                  Assert.False(au.Button1.Enabled)
                                                              End Sub)
    End Sub

    <Fact>
    Public Sub AnAirportWebPageThatCannotBeOpenedIsNamed()
        Host.Install()
        ' Mono's shell execute never opens a web address here, so the job ends in its message.
        Dim d = Dialogs.Airport(Of Form3)({"YSSY", "SYDNEY", "YMMM", "http://www.example.com/yssy"}, Sub(au) au.Button5.PerformClick())
        ' The two parts of the message are joined by a lone carriage return.
        Assert.Equal("Unable to open YSSY Web page" & vbCr & "(http://www.example.com/yssy)", d.Last)
    End Sub

    <Fact>
    Public Sub DapChartKeepsPageTwoOnlyWhenAsked()
        Host.Install()
        Dialogs.Airport(Of Form3)({"YSSY", "SYDNEY", "YMMM"}, Sub(au)
                                                                  au.Button1.PerformClick()
                                                                  ' With Page1Only on by default, only page 1 of the
                                                                  ' chart is saved.
                                                                  Assert.False(File.Exists(Host.Efb("YSSY_SYDNEY/YSSY_AERODROME_CHART_PAGE_2.pdf")))
                                                                  au.Page1Only.Checked = False
                                                                  ' Unticking Page1Only downloads page 2 as well.
                                                                  au.Button1.PerformClick()
                                                                  ' Page 1 alone again: the page 2 already saved is not opened.
                                                                  au.Page1Only.Checked = True
                                                                  au.Button1.PerformClick()
                                                                  ' CommandStr holds the last command built, ending in
                                                                  ' the quoted path of page 1.
                                                                  Assert.EndsWith("PAGE_1.pdf""", au.CommandStr)
                                                              End Sub)
        Assert.StartsWith("%PDF", File.ReadAllText(Host.Efb("YSSY_SYDNEY/YSSY_AERODROME_CHART_PAGE_1.pdf")))
        Assert.True(File.Exists(Host.Efb("YSSY_SYDNEY/YSSY_AERODROME_CHART_PAGE_2.pdf")))
    End Sub

    <Fact>
    Public Sub DapChartsForAllAirportsAndForABriefingArea()
        Host.Install()
        ' Form2's Button1 opens Form3, and each Button1 click there opens a pick window. "(*ALL)"
        ' takes every airport. "(*BrA)" picks a briefing area, and the following "30" is typed
        ' into the entry window.
        Dim d = Dialogs.Run(Sub() Host.Start().Button1.PerformClick(),
                            Dialogs.Window(Of Form2)(Sub(r) r.Button1.PerformClick()),
                            Dialogs.Window(Of Form3)(Sub(au)
                                                         au.Button1.PerformClick()
                                                         au.Button1.PerformClick()
                                                     End Sub), "(*ALL)", "(*BrA)", "30")
        Assert.Equal({"5 Aerodrome Charts have been downloaded to the EFB.",
                      "2 Aerodrome Charts from Briefing Area 30 have been downloaded to the EFB."}, d.Messages)
        ' A chart saved with no page suffix sits beside charts saved per page, as for YMML.
        Assert.True(File.Exists(Host.Efb("YBAS_ALICE SPRINGS/YBAS_AERODROME_CHART.pdf")))
        Assert.True(File.Exists(Host.Efb("YMML_MELBOURNE/YMML_AERODROME_CHART_PAGE_1.pdf")))
        ' YSCN has no chart, so no folder is made for it.
        Assert.False(Directory.Exists(Host.Efb("YSCN_CAMDEN")))
    End Sub

    <Fact>
    Public Sub ErsaFacComesFromTheCurrentCycleOrThePendingOne()
        Host.Install()
        Dim cycles = AustralianCycles()
        ' Under regional settings with other month names too.
        Dialogs.Run(Sub()
                        ' The culture is set inside the job because Run executes the job on a
                        ' thread of its own; the test's own thread is left unchanged.
                        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fr-FR")
                        Host.Start("YMML", "MELBOURNE", "YMMM").Button1.PerformClick()
                    End Sub, Dialogs.Window(Of Form3)(Sub(au) au.Button2.PerformClick()))
        ' The expected name is formatted with the test thread's culture, so the saved file name
        ' must not depend on the job thread's French month names.
        Assert.True(File.Exists(Host.Efb("YMML_MELBOURNE/YMML_ERSA_FAC_" & cycles(0).ToString("dd-MMM-yyyy") & ".pdf")))
        ' The index keeps the airports alone, past the last FAC link, which is not an airport's.
        Assert.Equal(7, File.ReadAllLines(Host.Index() & "ersaindex").Length)
        ' A cycle index that already names the next cycle: the site still holds it as pending.
        Directory.CreateDirectory(Host.Index())
        ' The written index lists the next cycle first, then one 28 days later. Per the comment
        ' above, the program then fetches from the pending folder.
        File.WriteAllLines(Host.Index() & "cycleindex", {"Cycle dates", "***AS", cycles(1).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture),
                                                    cycles(1).AddDays(28).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture), "***END"})
        ' Deleting ersaindex makes the next window rebuild it from the index written above.
        File.Delete(Host.Index() & "ersaindex")
        Dialogs.Airport(Of Form3)({"YMML", "MELBOURNE", "YMMM"}, Sub(au) au.Button2.PerformClick())
        Assert.True(File.Exists(Host.Efb("YMML_MELBOURNE/YMML_ERSA_FAC_" & cycles(1).ToString("dd-MMM-yyyy") & ".pdf")))
        ' The first line of the rebuilt ersaindex holds the base address it was read from.
        Assert.Equal("http://www.airservicesaustralia.com/aip/pending/ersa/", File.ReadAllLines(Host.Index() & "ersaindex")(0))
    End Sub

    <Fact>
    Public Sub AChartTheServerDoesNotHoldAndAnIndexForAnotherCycleAreReported()
        Host.Install()
        Directory.CreateDirectory(Host.Index())
        ' The dapindex row is tab-separated: ID, name, chart file, then a trailing tab. The cycle
        ' index puts the cycle in force 3 days ago and the next one in 25 days.
        File.WriteAllText(Host.Index() & "dapindex", "YSSY" & vbTab & "SYDNEY" & vbTab & "YSSYAD09.pdf" & vbTab)
        File.WriteAllLines(Host.Index() & "cycleindex", {"Cycle dates", "***AS", Date.Today.AddDays(-3).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture),
                                                    Date.Today.AddDays(25).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture), "***END"})
        Dim d = Dialogs.Airport(Of Form3)({"YSSY", "SYDNEY", "YMMM"}, Sub(au)
                                                                          ' The ERSA index cannot be obtained, so Button2
                                                                          ' reports no listing and the first message box is
                                                                          ' shown.
                                                                          Assert.Equal("YSSY doesn't have an ERSA FAC listing", au.Button2.Text)
                                                                          au.Button1.PerformClick()
                                                                      End Sub)
        ' Button1 asks for the chart file named in dapindex, which the server does not hold,
        ' giving the second message.
        Assert.Equal({"Could not obtain the ERSA index.", "Unable to obtain the document at this time."}, d.Messages)
    End Sub

    <Fact>
    Public Sub NewZealandChartMakesTheAirportFolderThenCannotOpenIt()
        Host.Install()
        ' Each window with an index no longer current checks the site again; no check keeps its
        ' connection.
        For Each i In {1, 2}
            ' Each run ages nzindex by 5 hours inside its job, so the next window finds it out of
            ' date and checks the site again. Neither run may show a message.
            Dim d = Dialogs.Airport(Of NZ)({"NZAA", "AUCKLAND", "NZZC"}, Sub(nz) File.SetLastWriteTime(Host.Index() & "nzindex", Date.Now.AddHours(-5)))
            Assert.Empty(d.Messages)
        Next
        ' Run wraps the job's failure in a new Exception that keeps it as the inner exception.
        ' Here that is the Win32Exception from opening the chart, thrown after the folder has been
        ' made.
        Dim failure = Assert.Throws(Of Exception)(
            Sub() Dialogs.Airport(Of NZ)({"NZAA", "AUCKLAND", "NZZC"}, Sub(nz)
                                                                           Assert.Equal("NZAIP Aerodrome Chart for NZAA", nz.Button1.Text)
                                                                           nz.Button1.PerformClick()
                                                                       End Sub))
        Assert.IsType(Of ComponentModel.Win32Exception)(failure.InnerException)
        Assert.True(Directory.Exists(Host.Efb("NZAA_AUCKLAND")))
        ' The index starts at the first link and ends at the last, whichever kind each is.
        Dim rows = File.ReadAllLines(Host.Index() & "nzindex")
        ' Each nzindex row is tab-separated: ID, name, then a letter for the kind of link. Row 0
        ' is NZAA and row 4 is NZWN.
        Assert.Equal({"NZAA", "AUCKLAND", "I"}, rows(0).Split(ControlChars.Tab))
        Assert.Equal({"NZWN", "WELLINGTON", "I"}, rows(4).Split(ControlChars.Tab))
    End Sub

    <Fact>
    Public Sub UnitedStatesIndexCarriesTheCycleAndTheAfdPdfIsSaved()
        Host.Install()
        ' The cycle is the first line of the server's usindex, and the AFD file name carries it.
        Dim cycle = New WebClient().DownloadString("http://navfarm.pocketfms.com/EFBManager/usindex.txt").Split({vbCrLf}, StringSplitOptions.None)(0)
        ' Form2's Button3 opens the US window. Its Button2 then opens the pick window, which is
        ' answered "(ORH)".
        Dialogs.Run(Sub() Host.Start().Button1.PerformClick(),
                    Dialogs.Window(Of Form2)(Sub(r) r.Button3.PerformClick()),
                    Dialogs.Window(Of US)(Sub(us) us.Button2.PerformClick()), "(ORH)")
        Assert.StartsWith("%PDF", File.ReadAllText(Host.Efb("ORH_WORCESTER RGNL/ORH_AFD_" & cycle & ".pdf")))
        ' The saved index carries the cycle in force, so the next window loads it as it is.
        File.WriteAllText(Host.Index() & "usindex", File.ReadAllText(Host.Index() & "usindex").Replace("WORCESTER RGNL", "WORCESTER KEPT"))
        Dim name As String = ""
        Dialogs.Run(Sub() Host.Start().Button1.PerformClick(),
                    Dialogs.Window(Of Form2)(Sub(r) r.Button3.PerformClick()),
                    Dialogs.Window(Of US)(Sub(us) name = Host.MainWindow().USAirportList(2, 1)))
        Assert.Equal("WORCESTER KEPT", name)
    End Sub

    <Fact>
    Public Sub CanadaLoadsTheCopaIndex()
        Host.Install()
        Dim first As String = ""
        ' Form2's Button4 opens the Canada window. Its Button1 needs an airport, and the Nothing
        ' answer cancels the pick. The COPA index is still loaded and saved.
        Dialogs.Run(Sub() Host.Start().Button1.PerformClick(),
                    Dialogs.Window(Of Form2)(Sub(r) r.Button4.PerformClick()),
                    Dialogs.Window(Of CA)(Sub(ca)
                                                      ca.Button1.PerformClick()
                                                      first = Host.MainWindow().COPAAirportList(1, 1)
                                                  End Sub), Nothing)
        Assert.Equal("OTTAWA/MACDONALD-CARTIER INTL", first)
        Assert.True(File.Exists(Host.Index() & "copaindex"))
    End Sub
End Class
