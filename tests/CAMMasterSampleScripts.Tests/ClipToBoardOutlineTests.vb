Imports CAMMaster_Sample_Scripts

''' <summary>The panel's jobs, through the main window, read back through the host.</summary>
Public Class ClipToBoardOutlineTests

    ''' <summary>
    ''' Four traces forming a closed 4 by 3 rectangle on a visible BOL layer; joined end to end they
    ''' give five points, the last equal to the first, so the chain is closed.
    ''' </summary>
    Private ReadOnly Outline() As String = {"LAYER BOL 1 Board Outline", "TRACE 0 0 4 0", "TRACE 4 0 4 3", "TRACE 4 3 0 3", "TRACE 0 3 0 0"}
    ''' <summary>
    ''' Every ToolClass attaches to the process's one job, so this reads back what OpenJob loaded
    ''' and the panel changed.
    ''' </summary>
    Private ReadOnly CAM As New CAMMaster.ToolClass

    ''' <summary>
    ''' One "text=checked" entry per check box, in control order, so one assertion covers names and
    ''' check states.
    ''' </summary>
    Private Function Rows(ByVal panel As ClipToBoardOutline) As String()
        Return panel.pnlLayersToClip.Controls.OfType(Of CheckBox).Select(Function(chk) chk.Text & "=" & chk.Checked.ToString).ToArray
    End Function

    ''' <summary>
    ''' Visibility flags of layers 1 to the highest loaded layer, comma-joined, for example "1,0".
    ''' </summary>
    Private Function Visibility() As String
        Return String.Join(",", Enumerable.Range(1, CAM.GetHighestLoadedLayer).Select(Function(n) CAM.LayerVisible(n).ToString))
    End Function

    <Fact>
    Public Sub RefreshListsTheLayersWithElementsAndPreselectsTheOutline()
        ' Layer 2 has no elements and the hidden layer 3 has "|" in its name; the expected list
        ' drops the empty layer, shows "|" as "_", leaves the hidden layer unchecked and
        ' preselects the outline.
        OpenJob({"LAYER TOP 1 Top Copper", "FLASH 1 1", "LAYER DRL 1 Drill", "LAYER BOT 0 Bottom|Copper", "FLASH 1 2"}.Concat(Outline).ToArray)
        Using frm As MainForm = ShowMainForm()
            Dim panel As ClipToBoardOutline = frm.ClipToBoardOutline1
            panel.btnRefresh.PerformClick()
            Assert.Equal({"Top Copper=True", "Bottom_Copper=False", "Board Outline=True"}, Rows(panel))
            Assert.Equal({"Top Copper", "Bottom_Copper", "Board Outline"}, panel.cboSelectBoardOutlineLayer.Items.Cast(Of String))
            Assert.Equal("Board Outline", panel.cboSelectBoardOutlineLayer.SelectedItem)

            ' A job of only a comment line loads no layer, so refreshing should show the no-data
            ' message and empty the list.
            OpenJob("# nothing loaded")
            Dim said As List(Of String) = Answering(Sub() panel.btnRefresh.PerformClick())
            Assert.Equal({"No Data Loaded: Please load data into CAMMaster" & vbCrLf & "and try again."}, said)
            Assert.Empty(Rows(panel))
        End Using
    End Sub

    <Fact>
    Public Sub LayerBoxesAndAllOnAllOffShowAndHideLayers()
        OpenJob("LAYER TOP 1 Top Copper", "FLASH 1 1", "LAYER BOT 1 Bottom Copper", "FLASH 1 2")
        Using frm As MainForm = ShowMainForm()
            Dim panel As ClipToBoardOutline = frm.ClipToBoardOutline1
            panel.btnRefresh.PerformClick()
            ' Unchecking the second box hides layer 2 at once, with no further refresh.
            CType(panel.pnlLayersToClip.Controls(1), CheckBox).Checked = False
            Assert.Equal("1,0", Visibility)
            panel.optAllOff.Checked = True
            Assert.Equal("0,0", Visibility)
            panel.optAllOn.Checked = True
            Assert.Equal("1,1", Visibility)
        End Using
    End Sub

    <Fact>
    Public Sub ClipDeletesWhatIsOutsideOnTheLayersAnsweredYes()
        ' Top Copper crosses the outline, Bottom Copper has a flash within the margin of its edge,
        ' and the hidden Silkscreen Top is not offered.
        OpenJob({"LAYER TOP 1 Top Copper", "FLASH 1 1", "TRACE 3 2 5 2", "LAYER BOT 1 Bottom Copper", "FLASH 1 2", "FLASH 0.005 1", "LAYER SST 0 Silkscreen Top", "FLASH 9 9"}.Concat(Outline).ToArray)
        ' These flags are set so the end of the test can show that clipping keeps them with the
        ' layer's name.
        CAM.LayerNegative(1) = 1
        CAM.LayerScratch(1) = 1
        Using frm As MainForm = ShowMainForm()
            Dim panel As ClipToBoardOutline = frm.ClipToBoardOutline1
            panel.btnRefresh.PerformClick()
            ' Yes answers the Top Copper question and No the Bottom Copper one; the summary, with
            ' the queue used up, gets OK.
            Dim said As List(Of String) = Answering(Sub() panel.btnClipToBoardOutline.PerformClick(), DialogResult.Yes, DialogResult.No)
            Assert.Equal(3, said.Count)
            Assert.Contains("Top Copper", said(0))
            Assert.Contains("Bottom Copper", said(1))
            Assert.Equal("Layers Modified: The following layers were modified:" & vbCrLf & vbCrLf & "Top Copper", said(2))
        End Using
        ' The trace from (3,2) to (5,2) ends outside and goes, leaving one flash on layer 1; layer
        ' 2 keeps its flash 0.005 from the edge x = 0, inside the 0.012 margin, because it was
        ' answered No.
        Assert.Equal(4, CAM.GetHighestLoadedLayer)
        Assert.Equal({"Top Copper", "Flashes=1", "1", "1"}, {CAM.LayerName(1), CAM.GetLayerElementCounts(1), CAM.LayerNegative(1).ToString, CAM.LayerScratch(1).ToString})
        Assert.Equal("Flashes=2", CAM.GetLayerElementCounts(2))
        Assert.Equal("Flashes=1", CAM.GetLayerElementCounts(3))
        Assert.Equal("1,1,0,1", Visibility)
    End Sub

    <Fact>
    Public Sub ClipAnsweredNoOrCancelLeavesTheLayers()
        ' Each copper layer has a flash outside the rectangle, at (5,1) and (6,2), so both are
        ' offered.
        OpenJob({"LAYER TOP 1 Top Copper", "FLASH 1 1", "FLASH 5 1", "LAYER BOT 1 Bottom Copper", "FLASH 6 2"}.Concat(Outline).ToArray)
        Using frm As MainForm = ShowMainForm()
            Dim panel As ClipToBoardOutline = frm.ClipToBoardOutline1
            panel.btnRefresh.PerformClick()
            Dim said As List(Of String) = Answering(Sub() panel.btnClipToBoardOutline.PerformClick(), DialogResult.No, DialogResult.No)
            Assert.Equal("No Changes: No layers were modified.", said.Last)

            ' Cancel on the first question ends the run after that one dialog.
            said = Answering(Sub() panel.btnClipToBoardOutline.PerformClick(), DialogResult.Cancel)
            Assert.Equal(1, said.Count)
        End Using
        Assert.Equal(3, CAM.GetHighestLoadedLayer)
        Assert.Equal({"Flashes=2", "Flashes=1"}, {CAM.GetLayerElementCounts(1), CAM.GetLayerElementCounts(2)})
        Assert.Equal("1,1,1", Visibility)
    End Sub

    ''' <summary>
    ''' Rows: the only layer is typed TOP, not BOL; two out-and-back pairs, each a three-point chain
    ''' that never closes; three sides of the rectangle, one open chain. "|" marks a line break.
    ''' </summary>
    <Theory>
    <InlineData("No Board Outline Identified: You must select a layer that|contains your board outline.", "LAYER TOP 1 Outline", "TRACE 0 0 4 0", "TRACE 4 0 0 0")>
    <InlineData("Invalid Board Outline: Multiple rout paths found.", "LAYER BOL 1 Outline", "TRACE 0 0 1 0", "TRACE 1 0 0 0", "TRACE 2 0 3 0", "TRACE 3 0 2 0")>
    <InlineData("Invalid Board Outline: No closed path found on|Board Outline layer.", "LAYER BOL 1 Outline", "TRACE 0 0 4 0", "TRACE 4 0 4 3", "TRACE 4 3 0 3")>
    Public Sub ClipRefusesAnOutlineItCannotUse(ByVal strMessage As String, ParamArray strJob() As String)
        OpenJob(strJob)
        Using frm As MainForm = ShowMainForm()
            Dim panel As ClipToBoardOutline = frm.ClipToBoardOutline1
            panel.btnRefresh.PerformClick()
            Dim said As List(Of String) = Answering(Sub() panel.btnClipToBoardOutline.PerformClick())
            Assert.Equal({strMessage.Replace("|", vbCrLf)}, said)
        End Using
        ' A refused outline leaves only the job's one layer.
        Assert.Equal(1, CAM.GetHighestLoadedLayer)
    End Sub

End Class
