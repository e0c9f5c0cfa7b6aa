Imports WindowsApplication1

Public Class DialogTests
    <Fact>
    Public Sub SelectAirportListsTheCallersAirportsAndParsesThePick()
        Host.Install()
        Dim picked As String = ""
        Dialogs.Run(Sub()
                        Dim main = Host.Start()
                        ' With WhoCallsForm4 set to "USPDF", Form4 lists only rows that have a
                        ' third column. BOS has none, so only ORH is shown, as "NAME (ID)". Rows
                        ' are filled from index 1.
                        main.WhoCallsForm4 = "USPDF"
                        main.USAirportList(1, 0) = "BOS" : main.USAirportList(1, 1) = "GENERAL EDWARD LAWRENCE LOGAN INTL"
                        main.USAirportList(2, 0) = "ORH" : main.USAirportList(2, 1) = "WORCESTER REGIONAL" : main.USAirportList(2, 2) = "ne_1.pdf"
                        Dim pick As New Form4
                        pick.Show()
                        Assert.Equal({"WORCESTER REGIONAL (ORH)"}, pick.ListBox1.Items.Cast(Of String)())
                        pick.Close()
                        ' The first dialog is answered "(ORH)", and the pick fills AirportID and
                        ' AIPAirportName. The second gets no answer left, so it is cancelled and
                        ' both come back empty; only "|" is appended.
                        Call New Form4().ShowDialog()
                        picked = main.AirportID & "|" & main.AIPAirportName
                        Call New Form4().ShowDialog()
                        picked &= "|" & main.AirportID & main.AIPAirportName
                    End Sub, "(ORH)", Nothing)
        Assert.Equal("ORH|WORCESTER REGIONAL|", picked)
    End Sub

    <Fact>
    Public Sub EnterIDHoldsTheCallersLengthRules()
        Host.Install()
        Dim entered As String = ""
        Dim d = Dialogs.Run(Sub()
                                Dim main = Host.Start()
                                main.WhoCallsForm6 = "COPA"
                                ' For COPA, "AB" (2 characters) and "toolongid" (9) are refused,
                                ' each with a message box. "cyyz" is accepted and upper-cased. For
                                ' OZLOC the two-character "AB" is accepted.
                                Call New Form6().ShowDialog()
                                entered = main.AirportID
                                main.WhoCallsForm6 = "OZLOC"
                                Call New Form6().ShowDialog()
                                entered &= "|" & main.AirportID
                            End Sub, "AB", "toolongid", "cyyz", "AB")
        Assert.Equal("CYYZ|AB", entered)
        Assert.Equal({"An Airport ID must be greater than 2 characters and less then 8.",
                      "An Airport ID must be greater than 2 characters and less then 8."}, d.Messages)
    End Sub
End Class
