Imports WindowsApplication1

Public Class RuleTests
    <Fact>
    Public Sub CleanFilenameReplacesIllegalCharactersAndDropsWhatFollowsAComma()
        Dim main As New Form1
        ' Each of the ten illegal characters becomes the replacement, while "Foo/Bar, West" keeps
        ' only "Foo_Bar": the comma and everything after it are dropped.
        Assert.Equal("A_B_C_D_E_F_G_H_I_J", main.CleanFilename("A:B\C/D?E*F<G>H|I""J", "_"))
        Assert.Equal("Foo_Bar", main.CleanFilename("Foo/Bar, West", "_"))
        ' A leading comma leaves nothing, so the result is an empty string.
        Assert.Equal("", main.CleanFilename(", West", "_"))
    End Sub

    <Fact>
    Public Sub SetupEFBAirportPathRenamesABareIDFolderAndKeepsANamedOne()
        Host.Install()
        Dialogs.Run(Sub()
                        Directory.CreateDirectory(Host.Efb("YSSY"))
                        Directory.CreateDirectory(Host.Efb("YMML_MELBOURNE"))
                        Dim main = Host.Start()
                        main.PFMSAirportName = "SYDNEY"
                        main.AirportID = "YSSY"
                        ' A folder named only "YSSY" is renamed to "YSSY_SYDNEY" rather than a
                        ' second folder being made beside it.
                        main.SetupEFBAirportPath()
                        Assert.True(Directory.Exists(Host.Efb("YSSY_SYDNEY")))
                        Assert.False(Directory.Exists(Host.Efb("YSSY")))
                        main.PFMSAirportName = "MELBOURNE INTL"
                        main.AirportID = "YMML"
                        ' "YMML_MELBOURNE" already exists, so it is kept and the name change to
                        ' "MELBOURNE INTL" creates no new folder.
                        main.SetupEFBAirportPath()
                        Assert.EndsWith("YMML_MELBOURNE\", main.AirportPath)
                        Assert.False(Directory.Exists(Host.Efb("YMML_MELBOURNE INTL")))
                        ' A longer ID that starts with this one has a folder of its own.
                        Directory.CreateDirectory(Host.Efb("ABCD_DELTA"))
                        main.PFMSAirportName = "ALPHA"
                        main.AirportID = "ABC"
                        ' Matching must stop at the ID, so "ABCD_DELTA" is not taken for "ABC" and
                        ' a fresh "ABC_ALPHA" folder is made.
                        main.SetupEFBAirportPath()
                        Assert.EndsWith("ABC_ALPHA\", main.AirportPath)
                        Assert.True(Directory.Exists(Host.Efb("ABC_ALPHA")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub GetCycleDateGivesTheLastDateOfTheSectionNotAfterToday()
        Dim cycles = Path.GetTempFileName()
        ' Dates are written in the invariant culture so the file parses the same on any machine.
        Dim day = Function(n As Integer) Date.Today.AddDays(n).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' The Australian section has no date after today: its last one is still in force.
        File.WriteAllLines(cycles, {"cycle dates", "***US", day(-40), day(-12), day(16), "***AS",
                                    day(-30), day(-2), "***END"})
        Dim main As New Form1
        Dim found As New List(Of Date)
        ' For US, the future date (+16) is skipped, leaving -12. For AS, -2 is the last date in
        ' its section.
        Dim d = Dialogs.Run(Sub() found.AddRange({main.GetCycleDate(cycles, "AS"), main.GetCycleDate(cycles, "US")}))
        Assert.Equal({Date.Today.AddDays(-2), Date.Today.AddDays(-12)}, found)
        ' Neither lookup shows a message.
        Assert.Empty(d.Messages)
    End Sub

    <Fact>
    Public Sub GetFileCurrencyCountsHoursWithZeroOnlyForAMissingFile()
        Dim main As New Form1
        Dim name = Path.GetTempFileName()
        ' A file written just now still counts as 1 hour, keeping 0 free to mean missing.
        Assert.Equal(1, main.GetFileCurrency(name))
        File.SetLastWriteTime(name, Date.Now.AddHours(-30))
        Assert.Equal(30, main.GetFileCurrency(name))
        File.Delete(name)
        ' Once the file is deleted, the count is 0.
        Assert.Equal(0, main.GetFileCurrency(name))
    End Sub
End Class
