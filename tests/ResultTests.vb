''' <summary>
''' Tests that start the program from a temporary three-item list and check the scores it shows or
''' returns. WriteItemList builds the list file, and MessageBoxes runs a step while a timer records
''' and closes every box that step opens. Startup.Main replaces the shared ItemList and sets
''' gblnOutputStable, so each fact calls it first and later asserts read the list it loaded.
''' </summary>
Public Class ResultTests
    
    ' Three items: two finished OK, with the given responses, and one not finished.
    Private Shared Function WriteItemList(ByVal strResponse0 As String, ByVal strResponse1 As String) As String
        Dim strFile As String = IO.Path.GetTempFileName()
        ' The header is mixed case with a space, so it only matches "SOUND" and "STATUS" because
        ' clsItemList upper-cases it. The responses go in raw, so "abc" yields a non-numeric
        ' response.
        IO.File.WriteAllText(strFile, "Azimuth,Elevation,Ear,Gradient Type,Gradient Warping,Monaural Delay,Spectral Contrast,Amp,Sound,Response,Status" & vbLf &
            "30,0,1,1,0,0,1,-10,left.wav," & strResponse0 & ",FinishedOK" & vbLf &
            "-30,0,2,1,0,0,1,-10,O'Neil.wav," & strResponse1 & ",FinishedOK" & vbLf &
            "0,10,1,2,0,0,0.5,-10,front.wav,7,NotFinished" & vbLf)
        Return strFile
    End Function
    
    ' Runs a step, closing each message box that it shows; returns the boxes as "title: text".
    Private Shared Function MessageBoxes(ByVal stepToRun As Action) As List(Of String)
        Dim strBoxes As New List(Of String)
        Dim tmrClose As New Timer With {.Interval = 100}
        AddHandler tmrClose.Tick, Sub()
                                      ' ToList copies the open forms first, because closing a form
                                      ' changes Application.OpenForms during the loop.
                                      For Each frmBox As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          ' The title comes from Text and the message from the
                                          ' box's non-public field "msgbox_text", read by
                                          ' reflection.
                                          strBoxes.Add(frmBox.Text & ": " & frmBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frmBox))
                                          frmBox.Close()
                                      Next
                                  End Sub
        tmrClose.Start()
        ' The step runs synchronously, so ticks fire only while a modal box pumps messages, and
        ' boxes are recorded in the order shown.
        stepToRun()
        tmrClose.Stop()
        Return strBoxes
    End Function
    
    <Fact>
    Sub StartLoadsTheListConnectsAndScoresTheGivenItems()
        ' All three items are selected, but item 2 is NotFinished, so only responses 1 and 4
        ' count: (1+4)/2 = 2.5000.
        Dim strBoxes = MessageBoxes(Sub() Startup.Main({WriteItemList("1", "4"), "0", "1", "2"}))
        
        Assert.Equal({"Blocked Results: Score of Selected Items: 2.5000" & vbLf}, strBoxes)
        ' The apostrophe survives loading and the engine's quote doubling.
        Assert.Equal("O'Neil.wav", ItemList.Item(1, "SOUND"))
        Assert.Equal(clsItemList.Status.NotFinished, ItemList.ItemStatus(2, ""))
        Assert.True(gblnOutputStable)
    End Sub
    
    <Fact>
    Sub ExecuteScoresTheFinishedItemsOfTheSelection()
        Dim strBoxes = MessageBoxes(Sub()
                                        Startup.Main({WriteItemList("1", "4")})
                                        ' Item 2 is unfinished, so only item 1's response 4 is
                                        ' scored.
                                        ItemList.SelectedItems = {1, 2}
                                        Result.Execute(0)
                                    End Sub)
        
        Assert.Equal({"Blocked Results: Score of Selected Items: 4" & vbLf}, strBoxes)
    End Sub
    
    <Fact>
    Sub RangeReturnsTheScoreOfItsFinishedItems()
        Dim strScore As String = Nothing
        Dim strBoxes = MessageBoxes(Sub()
                                        Startup.Main({WriteItemList("1", "4")})
                                        ' Only items 0 and 1 are finished here, giving 2.5000, and
                                        ' no box is shown.
                                        strScore = CalculateBlockedResults(0, 2)
                                    End Sub)
        
        Assert.Equal("2.5000" & vbLf, strScore)
        Assert.Empty(strBoxes)
    End Sub
    
    <Fact>
    Sub NoScoreWithoutConnectionSelectionFinishedItemOrAnAcceptedStatement()
        Dim strScores As New List(Of String)
        Dim strBoxes = MessageBoxes(Sub()
                                        Startup.Main({WriteItemList("1", "4")})
                                        Assert.Null(ItemList.SelectedItems)
                                        strScores.Add(CalculateBlockedResults())
                                        ' This range holds only the unfinished item.
                                        strScores.Add(CalculateBlockedResults(2, 2))
                                        gblnOutputStable = False
                                        strScores.Add(CalculateBlockedResults(0, 2))
                                        ' Main connects again, so the later empty score comes from
                                        ' the rejected "abc" statement, not from the cleared flag.
                                        Startup.Main({WriteItemList("1", "abc")})
                                        strScores.Add(CalculateBlockedResults(0, 2))
                                    End Sub)
        
        Assert.Equal({"", "", "", ""}, strScores)
        Assert.Empty(strBoxes)
    End Sub
    
    <Fact>
    Sub TheSixIconsLoad()
        Assert.NotNull(Global.ExpSuite.My.Resources.connected)
        Assert.NotNull(Global.ExpSuite.My.Resources.disconnected)
        Assert.NotNull(Global.ExpSuite.My.Resources.network_idle)
        Assert.NotNull(Global.ExpSuite.My.Resources.network_offline)
        Assert.NotNull(Global.ExpSuite.My.Resources.network_transmit_receive)
        Assert.NotNull(Global.ExpSuite.My.Resources.Icon)
    End Sub
End Class
