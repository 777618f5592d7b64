Imports CAMMaster_Sample_Scripts

''' <summary>The start, the about box and the clip margin.</summary>
Public Class MainFormTests

    <Fact>
    Public Sub MainFormOpensWithThePanelAndTheSavedMargin()
        OpenJob("LAYER TOP 1 Top Copper", "FLASH 1 1")
        ' The margin is saved as 0.05 before the form is created, so the panel should show it on
        ' load.
        Using frm As MainForm = ShowMainForm(0.05)
            Assert.True(frm.ClipToBoardOutline1.Visible)
            Assert.Equal("0.05", frm.ClipToBoardOutline1.txtClipMargin.Text)
            ' The panel works with the host that its load linked to.
            frm.ClipToBoardOutline1.btnRefresh.PerformClick()
            ' Refresh lists the loaded layer, showing the panel reaches the job this process
            ' holds.
            Assert.Equal("Top Copper", frm.ClipToBoardOutline1.pnlLayersToClip.Controls(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub LinkToAToolThatHasExitedSaysSoAndGivesNoID()
        ' /bin/true exits at once, and waiting for it means LinkUp is given the ID of a process
        ' that has ended.
        Dim procGone As Process = Process.Start("/bin/true")
        procGone.WaitForExit()
        Dim intLinked As Integer = 0
        Dim said As List(Of String) = Answering(Sub() intLinked = New LinkToCAMMaster().LinkUp(procGone.Id))
        ' With no ID the start makes a new ToolClass rather than keep the old one.
        Assert.Equal(-1, intLinked)
        Assert.Equal(2, said.Count)
        ' Answering writes "caption: text", so the leading colon means the second dialog has an
        ' empty caption.
        Assert.StartsWith(": Unable to link", said(1))
    End Sub

    <Fact>
    Public Sub HelpAboutShowsProductAndVersionAndOkClosesIt()
        Using frm As MainForm = ShowMainForm()
            ' The about box is closed by its OK button; its title, product name and version make
            ' up the one entry.
            Dim said As List(Of String) = Answering(Sub() frm.AboutToolStripMenuItem.PerformClick())
            Assert.Equal({"About CAMMasterSampleScripts: CAMMaster Sample Scripts, Version 1.0.0.0"}, said)
        End Using
    End Sub

    <Fact>
    Public Sub MarginLeftIsSavedOnlyWhenItIsANumber()
        Using frm As MainForm = ShowMainForm()
            Dim txt As TextBox = frm.ClipToBoardOutline1.txtClipMargin
            txt.Focus()
            txt.Text = "0.03"
            ' Moving the focus off the box is what validates and saves the margin.
            frm.ClipToBoardOutline1.btnRefresh.Focus()
            Assert.Equal(0.03, CAMMaster_Sample_Scripts.My.MySettings.Default.ClipMargin)

            txt.Focus()
            txt.Text = "0.0.4"
            ' "0.0.4" does not parse as a number, so leaving the box shows the error and the saved
            ' 0.03 stays.
            Dim said As List(Of String) = Answering(Sub() frm.ClipToBoardOutline1.btnRefresh.Focus())
            Assert.Equal({"Invalid Entry: Please enter a number."}, said)
            Assert.Equal(0.03, CAMMaster_Sample_Scripts.My.MySettings.Default.ClipMargin)
        End Using
    End Sub

End Class
