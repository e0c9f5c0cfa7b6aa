' The sites of the stand-in web server (Server.vb). Each page is built for the request from the data
' in sites.txt, laid out the way the program's parsers read it; a PDF is a small valid PDF made for
' the name asked, and a name that the data does not hold gets no answer (404).
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Answer serves each request that Server passes it. It picks a site by host, then a page by path
''' and form fields, and builds the HTML, plain text or PDF from the rows that Load has read. Load
''' must run first: it files each tab-separated line that does not start with # into a list by its
''' first field, and the pages read those rows by position. Cycle counts whole periods of the given
''' length from Epoch to date the current cycle, or one offset from it. When Answer returns Nothing,
''' Server sends its 404 reply.
''' </summary>
Module Sites
    Public Users, Australia, NewZealand, UnitedStates, Canada As New List(Of String())

    ' An AIRAC effective date; the Australian cycles run every 28 days from it, the US ones every 56.
    ReadOnly Epoch As New Date(2026, 1, 22)

    Sub Load(ByVal file As String)
        For Each line In IO.File.ReadAllLines(file).Where(Function(l) Not l.StartsWith("#"))
            Dim fields = line.Split(ControlChars.Tab)
            Select Case fields(0)
                Case "USER" : Users.Add(fields)
                Case "AU" : Australia.Add(fields)
                Case "NZ" : NewZealand.Add(fields)
                Case "US" : UnitedStates.Add(fields)
                Case "CA" : Canada.Add(fields)
            End Select
        Next
    End Sub

    Function Cycle(ByVal days As Integer, Optional ByVal offset As Integer = 0) As Date
        Return Epoch.AddDays((Math.Floor((Date.Today - Epoch).TotalDays / days) + offset) * days)
    End Function

    Function Answer(ByVal url As Uri, ByVal form As Dictionary(Of String, String)) As Reply
        Dim path = url.AbsolutePath
        Select Case url.Host.ToLowerInvariant()
            Case "navfarm.pocketfms.com" : Return DataService(path)
            Case "www.airservicesaustralia.com"
                If path.StartsWith("/naips/") Then Return Naips(path, form)
                Return Aip(path, form)
            Case "www.aip.net.nz" : Return NzAip(path)
            Case "nfdc.faa.gov" : Return AirportDirectory(Value(form, "airportId"))
            Case "aeronav.faa.gov"
                If UnitedStates.Any(Function(a) a(3) <> "" AndAlso path = "/pdfs/" & a(3)) Then Return Pdf(path)
            Case "archive.copanational.org" : Return Copa(Value(form, "pr_id"), Value(form, "ap_id"))
            Case "www.flightplanning.navcanada.ca" : Return Awws(path, form)
        End Select
        Return Nothing
    End Function

    Function Value(ByVal form As Dictionary(Of String, String), ByVal name As String) As String
        Return If(form.ContainsKey(name), form(name), "")
    End Function

    Function Text(ByVal body As String, Optional ByVal type As String = "text/html") As Reply
        Return New Reply With {.ContentType = type, .Body = Encoding.UTF8.GetBytes(body)}
    End Function

    Function Page(ByVal title As String, ByVal body As String) As Reply
        Return Text("<html><head><title>" & title & "</title></head><body>" & vbLf & body & vbLf & "</body></html>")
    End Function

    ' A one-page PDF that shows its own name.
    Function Pdf(ByVal name As String) As Reply
        Dim content = "BT /F1 14 Tf 72 720 Td (" & name.Replace("(", "").Replace(")", "") & ") Tj ET"
        Dim objects = {"<< /Type /Catalog /Pages 2 0 R >>",
                       "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                       "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                       "<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream",
                       "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        Dim pdfText As New StringBuilder("%PDF-1.4" & vbLf)
        Dim offsets As New List(Of Integer)
        For i = 0 To objects.Length - 1
            offsets.Add(pdfText.Length)
            pdfText.Append((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref = pdfText.Length
        pdfText.Append("xref" & vbLf & "0 " & (objects.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
        For Each offset In offsets
            pdfText.Append(offset.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        pdfText.Append("trailer" & vbLf & "<< /Size " & (objects.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        Return New Reply With {.ContentType = "application/pdf", .Body = Encoding.ASCII.GetBytes(pdfText.ToString)}
    End Function

    ' The host program's data service: cycle dates and the airport indexes.
    Function DataService(ByVal path As String) As Reply
        Dim rows As IEnumerable(Of String)
        Select Case path
            Case "/EFBManager/cycledates.txt"
                Dim dates = Function(days As Integer, first As Integer, last As Integer) Enumerable.Range(first, last - first + 1) _
                                .Select(Function(n) Cycle(days, n).ToString("M/d/yyyy", CultureInfo.InvariantCulture))
                rows = {"Cycle dates", "***AS"}.Concat(dates(28, -2, 3)).Concat({"***US"}).Concat(dates(56, -2, 2)).Concat({"***END"})
            Case "/EFBManager/areaindex.txt"
                rows = {"Airport briefing areas", "***"}.Concat(Australia.Select(Function(a) a(1) & vbTab & "Area " & a(3)))
            Case "/EFBManager/usindex.txt"
                rows = {Cycle(56).ToString("ddMMMyyyy", CultureInfo.InvariantCulture)}.Concat(UnitedStates.Select(Function(a) a(1) & vbTab & a(2) & vbTab & a(3)))
            Case "/EFBManager/COPA_ARPT.txt"
                rows = Canada.Select(Function(a) a(1) & vbTab & a(2) & vbTab & a(3) & vbTab & a(4))
            Case Else
                Return Nothing
        End Select
        Return Text(String.Join(vbCrLf, rows), "text/plain")
    End Function

    ' The Australian AIP: the DAP index and charts, the ERSA index of the cycle in force (ver=1) or
    ' of the next one (ver=2), whose last FAC link is not an airport's, and its FAC documents, and
    ' the conditions of use.
    Function Aip(ByVal path As String, ByVal form As Dictionary(Of String, String)) As Reply
        Dim current = Cycle(28).ToString("dd-MMM-yyyy", CultureInfo.InvariantCulture)
        Dim pending = Cycle(28, 1).ToString("dd-MMM-yyyy", CultureInfo.InvariantCulture)
        If path = "/aip/aip.asp" AndAlso Value(form, "pg") = "40" Then
            Dim effective = If(Value(form, "ver") = "2", pending, current)
            Return Page("ERSA", "<h2>En Route Supplement Australia effective " & effective & "</h2>" & vbLf &
                        "<ul><li>GENERAL</li><li>AERODROMES</li></ul><b>AERODROMES</b>" & vbLf & "<table>" & vbLf &
                        String.Concat(Australia.Select(Function(a) "<tr><td class=""name"">" & a(2) & "</td><td><a href=""FAC_" & a(1) &
                                                                   "_" & effective & ".pdf"">FAC</a></td></tr>" & vbLf)) &
                        "<tr><td class=""name"">AERODROME NOTES</td><td><a href=""FAC_YNOTE_" & effective & ".pdf"">FAC</a></td></tr>" & vbLf & "</table>")
        ElseIf path = "/aip/aip.asp" Then
            Return Page("AIS Publications", "<h1>AIS Publications Conditions of Use</h1>")
        ElseIf path = "/aip/current/dap/AeroProcChartsTOC.htm" Then
            Return Page("DAP", "<div id=""MainSection"">" & vbLf & String.Concat(Australia.Select(Function(a) DapEntry(a))) & "</div>")
        ElseIf Australia.Any(Function(a) Enumerable.Range(1, CInt(a(4))).Any(Function(n) path = "/aip/current/dap/" & a(1) & "AD0" & n & ".pdf") OrElse
                                 path = "/aip/current/ersa/FAC_" & a(1) & "_" & current & ".pdf" OrElse
                                 path = "/aip/pending/ersa/FAC_" & a(1) & "_" & pending & ".pdf") Then
            Return Pdf(path)
        End If
        Return Nothing
    End Function

    Function DapEntry(ByVal a As String()) As String
        Dim entry = "<h3 style='margin-top:12px'>" & a(2) & " (" & a(1) & ")</h3><table>" & vbLf
        For n = 1 To CInt(a(4))
            entry &= "<tr><td>" & a(1) & "AD0" & n & "</td><td><a href=" & a(1) & "AD0" & n & ".pdf>AERODROME CHART" &
                     If(n > 1, " - PAGE " & n, "") & "</a></td></tr>" & vbLf
        Next
        Return entry & "<tr><td>" & a(1) & "NAP01</td><td><a href=" & a(1) & "NAP01.pdf>NOISE ABATEMENT PROCEDURES</a></td></tr>" & vbLf & "</table>" & vbLf
    End Function

    ' NAIPS: the logon form checked against its own users, the home page, the location and area
    ' forms, and their results for the location or area and the parts asked for.
    Function Naips(ByVal path As String, ByVal form As Dictionary(Of String, String)) As Reply
        Dim submit = "<input type=""submit"" value=""Submit"">"
        Select Case path
            Case "/naips/Account/Logon"
                If Users.Any(Function(u) u(1) = Value(form, "UserName") AndAlso u(2) = Value(form, "Password")) Then
                    Return Page("NAIPS", "<h1>NAIPS Home Page</h1><a href=""/naips/Briefing/Location"">Location Briefing</a>")
                End If
                Return Page("NAIPS", "<h1>NAIPS Login</h1>" & If(form.ContainsKey("UserName"), "<p>Invalid User Name or Password</p>", "") &
                            "<form method=""post"" action=""/naips/Account/Logon""><input type=""text"" name=""UserName"">" &
                            "<input type=""password"" name=""Password"">" & submit & "</form>")
            Case "/naips/Briefing/Location"
                Return Page("NAIPS", "<h1>Location Briefing</h1><form method=""post"" action=""/naips/Briefing/LocationResults"">" &
                            "<input type=""text"" id=""Locations_0_"" name=""Locations[0]"">" &
                            "<input type=""checkbox"" name=""NOTAM"" value=""true"" checked>NOTAM" &
                            "<input type=""checkbox"" name=""Met"" value=""true"" checked>MET" & submit & "</form>")
            Case "/naips/Briefing/LocationResults"
                Dim location = Value(form, "Locations[0]").ToUpperInvariant()
                Return Briefing("LocationResults", "LOCATION BRIEFING " & location,
                                Australia.Where(Function(a) a(1) = location), form.ContainsKey("NOTAM"), form.ContainsKey("Met"))
            Case "/naips/Briefing/Area"
                Return Page("NAIPS", "<h1>Area Briefing</h1><form method=""post"" action=""/naips/Briefing/AreaResults"">" &
                            "<input type=""text"" name=""BriefingArea1"">" &
                            "<input type=""checkbox"" name=""Notam"" value=""true"" checked>NOTAM" &
                            "<input type=""checkbox"" name=""Met"" value=""true"" checked>MET" & submit & "</form>")
            Case "/naips/Briefing/AreaResults"
                Dim area = Mid(Value(form, "BriefingArea1"), 2, 2)
                Return Briefing("Area Briefing Results", "AREA " & area & " BRIEFING",
                                Australia.Where(Function(a) a(3) = area), form.ContainsKey("Notam"), form.ContainsKey("Met"))
        End Select
        Return Nothing
    End Function

    ' The briefing text starts with the UTC date as dd/MM/yy from its tenth character on.
    Function Briefing(ByVal heading As String, ByVal title As String, ByVal airports As IEnumerable(Of String()),
                      ByVal notam As Boolean, ByVal met As Boolean) As Reply
        Dim lines As New List(Of String) From {"PREPARED " & Date.UtcNow.ToString("dd/MM/yy HHmm", CultureInfo.InvariantCulture) & " UTC", title}
        If notam Then lines.AddRange({"NOTAM"}.Concat(airports.Select(Function(a) a(1) & " " & a(5)).DefaultIfEmpty("NIL")))
        If met Then lines.AddRange({"MET"}.Concat(airports.Select(Function(a) a(6)).DefaultIfEmpty("NIL")))
        Return Page("NAIPS", "<h1>" & heading & "</h1><pre class=""briefing"">" & String.Join(vbLf, lines) & vbLf & "</pre>")
    End Function

    ' The NZ AIP: the home page with its conditions form, the answer to it, and the chart index.
    Function NzAip(ByVal path As String) As Reply
        Select Case path
            Case "/"
                Return Page("AIP New Zealand", "<h1>Welcome to AIP New Zealand</h1><h2>CONDITIONS OF USE OF AIPNZ</h2>" &
                            "<form method=""post"" action=""/Default.aspx""><input type=""submit"" name=""btnAgree"" value=""I Agree""></form>")
            Case "/Default.aspx"
                Return Page("AIP New Zealand", "<h1>AIP New Zealand</h1><a href=""NavWalk.aspx?section=CHARTS"">Charts</a>")
            Case "/NavWalk.aspx"
                Return Page("AIP New Zealand - Charts", "<h2 class=""home"">Aerodrome Charts</h2>" & vbLf & "<ul>" & vbLf &
                            String.Concat(NewZealand.Select(Function(a) "<li><a href=""" &
                                If(a(3) = "V", "pdf/" & a(1) & ".pdf"">" & a(2), "NavWalk.aspx?section=CHARTS&amp;tree=" & a(1) & """>" & a(2) & " ") &
                                "</a> (" & a(1) & ")</li>" & vbLf)) & "</ul>")
        End Select
        Return Nothing
    End Function

    ' The FAA A/FD page of an airport, between the header and footer blocks that US2EFB cuts away.
    Function AirportDirectory(ByVal id As String) As Reply
        Dim found = UnitedStates.Where(Function(a) a(1) = id.ToUpperInvariant()).Select(Function(a) "<h1>" & a(1) & " - " & a(2) & "</h1>" & vbLf &
                        "<table><tr><td>Airport Facility Directory entry for " & a(2) & "</td></tr></table>")
        Return Page("Airport Data", "<div id=""head"" ><table><tr><td>Airport Lookup</td></tr></table></div>" & vbLf &
                    "<!-- header --><table><tr><td><div>Menu</div></td></tr></table>" & vbLf &
                    found.DefaultIfEmpty("<p>No airport found for " & id & "</p>").First() & vbLf &
                    "<div id=""footer""><table><tr><td>Federal Aviation Administration</td></tr></table></div>")
    End Function

    ' COPA Places to Fly: an airport's page, with the blocks around it that COPA2EFB drops.
    Function Copa(ByVal province As String, ByVal number As String) As Reply
        Dim found = Canada.Where(Function(a) a(3) = province AndAlso a(4) = number).Select(Function(a) a(1) & " - " & a(2))
        Return Page("COPA Places to Fly", "<p><a href=""index.php"">Places to Fly</a></p>" & vbLf & "<div>Members' airport guide</div>" & vbLf &
                    "<table width=""600""><tr><td>" & found.DefaultIfEmpty("No airport found").First() & "</td></tr></table>" & vbLf &
                    "<p>Help us keep this guide current.</p>")
    End Function

    ' NAV CANADA AWWS: the NOTAM and METAR/TAF forms and the bulletins for the stations sent.
    Function Awws(ByVal path As String, ByVal form As Dictionary(Of String, String)) As Reply
        Dim stations = Value(form, "Stations").ToUpperInvariant().Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim found = Canada.Where(Function(a) stations.Contains(a(1))).ToList()
        Select Case path & "?" & Value(form, "Page")
            Case "/cgi-bin/CreePage.pl?Fore-obs/notam"
                Return Page("AWWS NOTAM", "<form method=""post"" action=""/cgi-bin/Fore-obs/notam.cgi""><input type=""text"" name=""Stations"">" &
                            "<input type=""checkbox"" name=""ni_File"" value=""on"">Aerodrome<input type=""checkbox"" name=""ni_FIR"" value=""on"">FIR" &
                            "<input type=""submit"" name=""get-bulletin"" value=""Get bulletin""></form>")
            Case "/cgi-bin/CreePage.pl?Fore-obs/metar-taf-map"
                Return Page("AWWS METAR/TAF", "<form method=""post"" action=""/cgi-bin/Fore-obs/metar.cgi""><input type=""text"" name=""Stations"">" &
                            "<input type=""checkbox"" name=""Format"" value=""dcd"">Plain language" &
                            "<input type=""submit"" name=""get-metar-taf"" value=""Get METAR/TAF""></form>")
            Case "/cgi-bin/Fore-obs/notam.cgi?"
                Dim bulletin As New StringBuilder("<br><br>")
                If form.ContainsKey("ni_File") Then
                    For Each a In found
                        bulletin.Append(NotamSection(a(1) & " " & a(2), "Aerodrome NOTAM file", a(6)))
                    Next
                End If
                If form.ContainsKey("ni_FIR") Then
                    For Each fir In found.Select(Function(a) a(5)).Distinct()
                        bulletin.Append(NotamSection(fir, "FIR NOTAM file", String.Join(vbLf, Canada.Where(Function(a) a(5) = fir).Select(Function(a) a(6)))))
                    Next
                End If
                ' The trailer is 209 characters long: NOTAM2EFBhtm keeps what comes before it.
                Return Page("AWWS NOTAM Bulletin", "<table><tr><td>NAV CANADA AWWS</td><td>&nbsp;&nbsp;</td></tr></table>" & vbLf &
                            "<!-- #BeginEditable ""body"" -->" & bulletin.ToString &
                            "<hr><p>This bulletin is built for flight planning from the NOTAM files in force when it was requested.</p>".PadRight(209) &
                            "<!-- #EndEditable -->")
            Case "/cgi-bin/Fore-obs/metar.cgi?"
                Dim plain = Value(form, "Format") = "dcd"
                Dim reports = found.Select(Function(a) "<pre>" & If(plain, Decoded(a(7)), a(7)) & vbLf & a(8) & "</pre>")
                ' Met2EFB reads the date as MM/dd/yyyy from the 54th character on and keeps the text
                ' up to 13 characters before "Horloge".
                Return Page("AWWS METAR/TAF", "<p>Request Generated by the NAV CANADA AWWS services on " &
                            Date.UtcNow.ToString("MM/dd/yyyy HHmm", CultureInfo.InvariantCulture) & " UTC</p>" & vbLf &
                            String.Join(vbLf, reports.DefaultIfEmpty("<pre>NIL</pre>")) & vbLf & "<p class=clk>Horloge / Clock " &
                            Date.UtcNow.ToString("HHmm", CultureInfo.InvariantCulture) & "Z</p>")
        End Select
        Return Nothing
    End Function

    Function NotamSection(ByVal heading As String, ByVal kind As String, ByVal notams As String) As String
        Return "&nbsp;&nbsp;<b>" & heading & "</b>&nbsp;&nbsp;<B>" & kind & "</B>" & vbLf &
               String.Concat(notams.Split(ControlChars.Lf).Select(Function(n) "<pre>&nbsp;" & n & "</pre>" & vbLf))
    End Function

    ' A METAR in plain language: station, time, wind, visibility, temperature and altimeter.
    Function Decoded(ByVal metar As String) As String
        Dim parts = metar.Split(" "c)
        Dim words As New List(Of String) From {"Station " & parts(0), "observed day " & Left(parts(1), 2) & " at " & Mid(parts(1), 3, 4) & " UTC"}
        For Each part In parts.Skip(2)
            If part.EndsWith("KT") Then
                words.Add("wind " & Left(part, 3) & " degrees at " & Mid(part, 4, 2) & " knots" & If(part.Contains("G"), " gusting " & Mid(part, 7, 2), ""))
            ElseIf part.EndsWith("SM") Then
                words.Add("visibility " & part.Replace("SM", "") & " statute miles")
            ElseIf part.Contains("/") Then
                Dim temps = part.Replace("M", "-").Split("/"c)
                words.Add("temperature " & CInt(temps(0)) & ", dew point " & CInt(temps(1)))
            ElseIf part.StartsWith("A") AndAlso part.Length = 5 Then
                words.Add("altimeter " & Mid(part, 2, 2) & "." & Mid(part, 4, 2) & " inches")
            End If
        Next
        Return String.Join("; ", words)
    End Function
End Module
