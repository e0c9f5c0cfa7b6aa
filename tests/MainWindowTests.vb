Imports WindowsApplication1

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class MainWindowTests
    <Fact>
    Public Sub StartWithoutArgumentsLeavesDocumentButtonsOff()
        Host.Install()
        Dialogs.Run(Sub()
                        Dim main = Host.Start()
                        ' Without arguments the title is just the program's name, and the three
                        ' document buttons stay off.
                        Assert.Equal("EFB Document Manager v4.0", main.Text)
                        Assert.False(main.Button3.Enabled)
                        Assert.False(main.Button4.Enabled)
                        Assert.False(main.Button5.Enabled)
                        Assert.True(Directory.Exists(Host.Efb()))
                    End Sub)
    End Sub

    <Fact>
    Public Sub StartForAnAirportMakesItsFolderAndDropsTheLeadingK()
        Host.Install()
        Dialogs.Run(Sub()
                        ' The fourth argument is the web page address; "????" gives none here.
                        Dim main = Host.Start("kabc", "Abc Field, Town", "KZNY", "????")
                        ' A leading k is dropped and the ID is upper-cased, so "kabc" becomes
                        ' "ABC". The folder name keeps the airport name only up to its comma: "Abc
                        ' Field, Town" gives "ABC FIELD".
                        Assert.Equal("ABC ABC FIELD, TOWN", main.Text)
                        Assert.True(Directory.Exists(Host.Efb("ABC_ABC FIELD")))
                        Assert.Equal("ABC Online Documents ...", main.Button1.Text)
                        Assert.True(main.Button1.Enabled)
                        Assert.False(main.Button4.Enabled)
                    End Sub)
        ' An FIR that no region window handles, with no web address, leaves Online Documents off.
        Host.Install()
        Dialogs.Run(Sub()
                        Dim main = Host.Start("EGLL", "Heathrow", "EGTT", "????")
                        Assert.False(main.Button1.Enabled)
                    End Sub)
    End Sub

    <Fact>
    Public Sub CopyADocumentAsksForTheAirportAndCopiesIt()
        Host.Install()
        ' GetTempFileName creates an empty file outside the test root, which serves as the
        ' document to copy.
        Dim source = Path.GetTempFileName()
        Dim d = Dialogs.Run(Sub()
                                Dim main = Host.Start()
                                ' The file dialog takes the source path, then Form6 takes "yssy",
                                ' which is upper-cased. No airport name was given, so the folder
                                ' is "YSSY_".
                                main.Button2.PerformClick()
                                Assert.True(File.Exists(Host.Efb("YSSY_/") & Path.GetFileName(source)))
                                ' Button4 turns on once the EFB holds a document.
                                Assert.True(main.Button4.Enabled)
                            End Sub, source, "yssy")
        Assert.Equal("The document has been copied to YSSY in the EFB.", d.Last)
    End Sub

    <Fact>
    Public Sub RemoveDeletesFilesAndTheFolderWithTheLastOne()
        Host.Install()
        Dim d = Dialogs.Run(Sub()
                                Dim folder = Host.Efb("YSSY_SYDNEY/")
                                ' The files are written inside the job but before Start, so the
                                ' main window finds them when it loads.
                                Directory.CreateDirectory(folder)
                                File.WriteAllText(folder & "a.txt", "a")
                                File.WriteAllText(folder & "b.txt", "b")
                                File.WriteAllText(Host.Efb("loose.txt"), "c")
                                Dim main = Host.Start()
                                ' The last loose file of the EFB folder goes, the folder stays.
                                main.Button3.PerformClick()
                                Assert.False(File.Exists(Host.Efb("loose.txt")))
                                Assert.True(File.Exists(folder & "a.txt"))
                                main.Button3.PerformClick()
                                Assert.False(File.Exists(folder & "a.txt"))
                                Assert.True(File.Exists(folder & "b.txt"))
                                main.Button3.PerformClick()
                                Assert.False(Directory.Exists(folder))
                            End Sub, Host.Efb("loose.txt"), Host.Efb("YSSY_SYDNEY/a.txt"), Host.Efb("YSSY_SYDNEY/b.txt"))
        Assert.Equal({"The document has been removed from the EFB.", "The document has been removed from the EFB.",
                      "The document(s) & airport folder have been removed from the EFB."}, d.Messages)
    End Sub

    <Fact>
    Public Sub RemoveAllDeletesEveryAirportFolderAfterOk()
        Host.Install()
        Dim d = Dialogs.Run(Sub()
                                Directory.CreateDirectory(Host.Efb("YSSY_SYDNEY"))
                                File.WriteAllText(Host.Efb("YSSY_SYDNEY/a.txt"), "a")
                                Directory.CreateDirectory(Host.Efb("NZAA_AUCKLAND"))
                                Dim main = Host.Start()
                                ' RemoveAll is on because airport folders exist when the window
                                ' loads.
                                Assert.True(main.RemoveAll.Enabled)
                                main.RemoveAll.Checked = True
                                ' The first message box asks for confirmation. Dialogs answers
                                ' every message box with OK, which the code takes as going ahead.
                                main.Button3.PerformClick()
                                ' Both airport folders are removed, the empty one as well as the
                                ' one holding a file.
                                Assert.Empty(Directory.GetDirectories(Host.Efb()))
                                Assert.False(main.RemoveAll.Checked)
                                Assert.False(main.Button3.Enabled)
                            End Sub)
        Assert.Equal("All documents & folders will be removed from the EFB?", d.Messages(0))
        Assert.Equal("All documents and folders have been removed from the EFB.", d.Last)
    End Sub

    <Fact>
    Public Sub FlightPlanLooksUpEveryPointEndingWithTheDeparture()
        Host.Install()
        ' The plan names YSSY as the departure under META and YMML as a ToPoint under LIB.
        Dim plan = Path.GetTempFileName()
        File.WriteAllText(plan, "<Plan><META><Departure><FriendlyShortname>YSSY</FriendlyShortname></Departure></META>" &
                          "<LIB><ToPoint><FriendlyShortname>YMML</FriendlyShortname></ToPoint></LIB></Plan>")
        Dim d = Dialogs.Run(Sub()
                                Directory.CreateDirectory(Host.Efb("YSSY_SYDNEY"))
                                File.WriteAllText(Host.Efb("YSSY_SYDNEY/chart.pdf"), "%PDF")
                                Dim main = Host.Start()
                                main.Button5.PerformClick()
                                ' FPObjectID is filled from index 1: the departure first, then
                                ' each ToPoint.
                                Assert.Equal({"YSSY", "YMML"}, {main.FPObjectID(1), main.FPObjectID(2)})
                                ' Only YSSY has a folder, so the airport path and the document
                                ' list come from it alone.
                                Assert.EndsWith("YSSY_SYDNEY\", main.AirportPath)
                                Assert.EndsWith("chart.pdf", main.DocList.Single())
                            End Sub, plan)
        ' A valid plan shows no message box.
        Assert.Empty(d.Messages)
    End Sub

    <Fact>
    Public Sub AFileThatIsNotAPlanIsReported()
        Host.Install()
        Dim plan = Path.GetTempFileName()
        File.WriteAllText(plan, "<Other><META /></Other>")
        Dim notXml = Path.GetTempFileName()
        File.WriteAllText(notXml, "not a plan")
        Dim d = Dialogs.Run(Sub()
                                Dim main = Host.Start()
                                ' Button5 is turned on by hand, because a start without arguments
                                ' leaves it off.
                                main.Button5.Enabled = True
                                main.Button5.PerformClick()
                                main.Button5.PerformClick()
                            End Sub, plan, notXml)
        ' A file with the wrong root element and a file that is not XML both give the same
        ' message.
        Assert.Equal({"Selected file is not a valid PocketFMS FlightPlan", "Selected file is not a valid PocketFMS FlightPlan"}, d.Messages)
    End Sub
End Class
