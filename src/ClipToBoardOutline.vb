' Clips the layers the user has left visible in CAMMaster against a chosen board outline layer. A
' refresh lists every non-empty layer as a checkbox and fills a combo of layer names, and each
' checkbox change writes the layer's visibility to CAMMaster and re-snapshots which layer numbers
' are visible. Clipping first checks the outline by turning it into one polygon on a trace layer
' above the loaded layers. Each snapshotted layer is then run through ClipToPoly on two more
' scratch layers, and the user decides whether flagged elements are removed. The Load handler must
' run first, because it wires the handlers, connects CAM and reads the saved margin.
Option Explicit On
Option Infer Off

Imports CAMMaster
Public Class ClipToBoardOutline
    Inherits ScriptPanel

#Region "Global Variables"
    'Variables used to connect to CAMMaster
    Private CAM As New CAMMaster.ToolClass
    ''' <summary>
    ''' When the panel loads, StartCAM on this link replaces the CAM instance created above, and all
    ''' later CAMMaster calls go through that returned object.
    ''' </summary>
    Private LTC As New LinkToCAMMaster

    ''' <summary>
    ''' CAMMaster flags are Int32 values, so these two constants are what gets written. Visibility
    ''' reads are compared only against IsTrue, so any other value is treated as hidden.
    ''' </summary>
    Private IsTrue As Int32 = 1
    Private IsFalse As Int32 = 0

    ''' <summary>
    ''' Checkbox layout: each box's Top is its index times (20 + 2), so the fourth box (index 3)
    ''' sits at 66.
    ''' </summary>
    Private intLabelHeight As Integer = 20
    Private intDistanceBetweenLabels As Integer = 2

    ''' <summary>
    ''' Margin handed to ClipToPoly. It is read from My.Settings on load and replaced whenever the
    ''' margin text box loses focus with a parsable number.
    ''' </summary>
    Private dblClipMargin As Double = 0.0
    ''' <summary>
    ''' Snapshot of the layer numbers that were visible at the last refresh or checkbox change.
    ''' Clipping only processes layers in it and restores visibility from it afterwards, because the
    ''' clip steps keep changing visibility without updating the snapshot.
    ''' </summary>
    Private cintVisibleLayerNumbers As New ObjectModel.Collection(Of Int32)
#End Region


#Region "Communication with CAMMaster"
    ''' <summary>
    ''' Handlers are attached at run time and only the Load handler calls this. A second call would
    ''' attach each handler again, so every event would fire it twice.
    ''' </summary>
    Private Sub AddEventHandlers()
        AddHandler btnRefresh.Click, AddressOf btnButton_Click
        AddHandler btnClipToBoardOutline.Click, AddressOf btnButton_Click
        AddHandler optAllOn.CheckedChanged, AddressOf optRadioButton_CheckedChanged
        AddHandler optAllOff.CheckedChanged, AddressOf optRadioButton_CheckedChanged
        AddHandler txtClipMargin.KeyPress, AddressOf txtTextBox_KeyPress
        AddHandler txtClipMargin.Leave, AddressOf txtTextBox_Leave
    End Sub
    ''' <summary>
    ''' Dispatches on the control's Name string. A control that is renamed in the designer falls
    ''' through to the Else alert instead of running its action.
    ''' </summary>
    Private Sub btnButton_Click(ByVal sender As Object, ByVal ea As System.EventArgs)

        Dim btn As Button = CType(sender, Button)
        Select Case btn.Name


            Case "btnRefresh"
                RefreshLayerList()
            Case "btnClipToBoardOutline"
                ClipLayersToBoardOutline()
            Case Else
                MessageBox.Show("Additional cases need to be handled in ClipToBoardOutline; btnButton_Cick", "Alert to Programmer!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select

    End Sub
    ''' <summary>
    ''' CheckedChanged fires on both the radio button being cleared and the one being set, so only
    ''' the newly checked one acts. Changing a box's Checked raises chkCheckBox_CheckedChanged for
    ''' that box, and the call after the loop then pushes the whole panel again.
    ''' </summary>
    Private Sub optRadioButton_CheckedChanged(ByVal sender As Object, ByVal ea As System.EventArgs)
        Dim opt As RadioButton = CType(sender, RadioButton)
        If opt.Checked Then
            Select Case opt.Name
                Case "optAllOn"
                    If pnlLayersToClip.Controls.Count <> 0 Then
                        Dim cntlLoop As Control = Nothing
                        Dim chkCntl As CheckBox = Nothing
                        For Each cntlLoop In pnlLayersToClip.Controls
                            ' The check uses the exact type name, so only plain CheckBox controls
                            ' are touched. RefreshLayerList puts only CheckBox controls in this
                            ' panel.
                            If cntlLoop.GetType.Name = "CheckBox" Then
                                chkCntl = CType(cntlLoop, CheckBox)
                                chkCntl.Checked = True
                            End If
                        Next
                        SetCAMMasterLayerVisibilityFromLayerToClipPanel()
                    End If
                Case "optAllOff"
                    If pnlLayersToClip.Controls.Count <> 0 Then
                        Dim cntlLoop As Control = Nothing
                        Dim chkCntl As CheckBox = Nothing
                        For Each cntlLoop In pnlLayersToClip.Controls
                            If cntlLoop.GetType.Name = "CheckBox" Then
                                chkCntl = CType(cntlLoop, CheckBox)
                                chkCntl.Checked = False
                            End If
                        Next
                        SetCAMMasterLayerVisibilityFromLayerToClipPanel()
                    End If
                Case Else
                    MessageBox.Show("Additional cases need to be handled in ClipToBoardOutline; optRadioButton_CheckedChanged", "Alert to Programmer!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select


        End If

    End Sub
    ''' <summary>
    ''' Finds the layer whose trimmed name equals the box text and stops at the first match, so with
    ''' duplicate names only the lowest-numbered layer changes. A layer whose name contained "|" is
    ''' shown with "_" and never matches here.
    ''' </summary>
    Private Sub chkCheckBox_CheckedChanged(ByVal sender As Object, ByVal ea As System.EventArgs)
        Dim chk As CheckBox = CType(sender, CheckBox)

        With CAM
            For intLoop As Int32 = 1 To .GetHighestLoadedLayer
                If .LayerName(intLoop).Trim = chk.Text.Trim Then
                    If chk.Checked Then
                        .LayerVisible(intLoop) = IsTrue
                    Else
                        .LayerVisible(intLoop) = IsFalse
                    End If
                    Exit For
                End If
            Next
            BuildVisibleLayerCollection()
        End With

    End Sub
    ''' <summary>
    ''' Lets digits, control keys such as backspace, "." and Enter through and beeps on anything
    ''' else. Text such as "1.2.3" still passes this filter and is rejected only when the box loses
    ''' focus.
    ''' </summary>
    Private Sub txtTextBox_KeyPress(ByVal sender As Object, ByVal kea As System.Windows.Forms.KeyPressEventArgs)
        Dim txt As TextBox = CType(sender, TextBox)
        Select Case txt.Name
            Case "txtClipMargin"
                If Not Char.IsNumber(kea.KeyChar) AndAlso Not Char.IsControl(kea.KeyChar) Then
                    If kea.KeyChar <> "."c AndAlso kea.KeyChar <> ControlChars.Cr Then

                        Beep()
                        kea.Handled = True
                    End If
                End If

            Case Else
                MessageBox.Show("Additional cases need to be handled in ClipToBoardOutline; txtTextBox_KeyPress", "Alert to Programmer!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
    End Sub
    ''' <summary>
    ''' CType parses the text with the current culture, and empty or malformed text throws. In that
    ''' case the field and the saved setting keep their previous value, and focus returns to the box
    ''' with its text selected.
    ''' </summary>
    Private Sub txtTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim txt As TextBox = CType(sender, TextBox)
        Select Case txt.Name
            Case "txtClipMargin"
                Try
                    dblClipMargin = CType(txt.Text, Double)
                    My.Settings.ClipMargin = dblClipMargin

                Catch ex As Exception
                    MessageBox.Show("Please enter a number.", "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txt.Focus()
                    txt.SelectAll()
                End Try

            Case Else
                MessageBox.Show("Additional cases need to be handled in ClipToBoardOutline; txtTextBox_Leave", "Alert to Programmer!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
    End Sub
#End Region

#Region "Normal Routines"
    ''' <summary>
    ''' Order matters: handlers are wired, CAM is connected before anything queries layers, then the
    ''' stored margin is shown in the text box.
    ''' </summary>
    Private Sub ClipToBoardOutline_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddEventHandlers()
        CAM = LTC.StartCAM()

        dblClipMargin = My.Settings.ClipMargin
        txtClipMargin.Text = dblClipMargin.ToString

    End Sub

    ''' <summary>
    ''' Rebuilds the checkbox panel and the outline combo from the loaded layers. It returns "OK" or
    ''' "No Data Loaded", and the button handler ignores that value.
    ''' </summary>
    Private Function RefreshLayerList() As String
        Dim strResults As String = "OK"
        Dim intHighestLoadedLayer As Int32

        ' Clear only removes the old checkboxes, so they are disposed first.
        For intControlLoop As Int32 = pnlLayersToClip.Controls.Count - 1 To 0 Step -1
            ' Disposing a control removes it from the panel's collection, so walking from the end
            ' keeps the remaining indexes valid.
            pnlLayersToClip.Controls(intControlLoop).Dispose()
        Next
        If pnlLayersToClip.Controls.Count <> 0 Then pnlLayersToClip.Controls.Clear()
        If cboSelectBoardOutlineLayer.Items.Count <> 0 Then cboSelectBoardOutlineLayer.Items.Clear()

        With CAM
            intHighestLoadedLayer = .GetHighestLoadedLayer
            ' A highest loaded layer of 0 means nothing is loaded. The panel and combo are left
            ' empty and the old snapshot is kept.
            Select Case intHighestLoadedLayer
                Case 0
                    MessageBox.Show("Please load data into CAMMaster" & vbNewLine & "and try again.", "No Data Loaded", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return "No Data Loaded"
            End Select

            ' Each entry is "name|visibility". A "|" in a name becomes "_" so the later Split
            ' gives exactly two parts; for example, a visible layer "Top|Cu" becomes "Top_Cu|1",
            ' which yields a checked box labelled "Top_Cu".
            Dim col As New ObjectModel.Collection(Of String)
            For intHLLloop As Int32 = 1 To .GetHighestLoadedLayer
                'Don't count empty data layers
                If .GetLayerElementCounts(intHLLloop) = "" Then Continue For
                If .LayerName(intHLLloop).Contains("|") Then
                    col.Add(.LayerName(intHLLloop).Replace("|"c, "_"c) & "|" & .LayerVisible(intHLLloop).ToString)
                Else
                    col.Add(.LayerName(intHLLloop) & "|" & .LayerVisible(intHLLloop).ToString)
                End If
            Next

            If col.Count <> 0 Then

                Dim strArray() As String
                For intColLoop As Int32 = 0 To col.Count - 1
                    Dim strLayer As String = col(intColLoop)
                    strArray = strLayer.Split("|"c)

                    ' The combo gets the same trimmed names as the checkboxes. Empty layers
                    ' therefore cannot be chosen as the outline.
                    cboSelectBoardOutlineLayer.Items.Add(strArray(0).Trim)

                    Dim chk As New CheckBox
                    chk.Name = "chkCB_" & intColLoop.ToString
                    ' Only a visibility string of exactly "1" produces a checked box.
                    If strArray(1) = "1" Then
                        chk.Checked = True
                    Else
                        chk.Checked = False
                    End If
                    chk.Left = 0
                    chk.Width = pnlLayersToClip.Width - 10
                    chk.Text = strArray(0).Trim
                    chk.Top = intColLoop * (intLabelHeight + intDistanceBetweenLabels)
                    ' Assigning Parent adds the box to the panel. The handler is attached only
                    ' after Checked is set, so building the list does not write visibility back to
                    ' CAMMaster.
                    chk.Parent = pnlLayersToClip

                    AddHandler chk.CheckedChanged, AddressOf chkCheckBox_CheckedChanged
                Next

                'set board outline layer if available
                For intHLLloop As Int32 = 1 To .GetHighestLoadedLayer
                    ' Preselects the first layer typed "BOL". If that layer was skipped as empty
                    ' or had its name altered, IndexOf gives -1 and the combo is left with no
                    ' selection.
                    If .LayerType(intHLLloop) = "BOL" Then
                        cboSelectBoardOutlineLayer.SelectedIndex = cboSelectBoardOutlineLayer.Items.IndexOf(.LayerName(intHLLloop).Trim)
                        Exit For
                    End If
                Next


                ' Takes the visibility snapshot that clipping will use.
                Call BuildVisibleLayerCollection()
            End If
        End With

        Return strResults

    End Function

    ''' <summary>
    ''' Pushes every checkbox state to CAMMaster using the same first-match-by-trimmed-name rule,
    ''' then re-snapshots visibility once at the end.
    ''' </summary>
    Private Sub SetCAMMasterLayerVisibilityFromLayerToClipPanel()
        Dim chkCntl As CheckBox
        If pnlLayersToClip.Controls.Count <> 0 Then

            Dim cntlLoop As Control = Nothing
            chkCntl = Nothing
            For Each cntlLoop In pnlLayersToClip.Controls
                If cntlLoop.GetType.Name = "CheckBox" Then
                    chkCntl = CType(cntlLoop, CheckBox)
                    With CAM
                        'the text of the checkbox control is the name of the layer
                        For intLoop As Int32 = 1 To .GetHighestLoadedLayer
                            If .LayerName(intLoop).Trim = chkCntl.Text.Trim Then
                                If chkCntl.Checked Then
                                    .LayerVisible(intLoop) = IsTrue
                                Else
                                    .LayerVisible(intLoop) = IsFalse
                                End If
                                Exit For
                            End If
                        Next

                    End With
                End If
            Next
            Call BuildVisibleLayerCollection()
        End If
    End Sub
    ''' <summary>
    ''' Scans layers 1 to the highest loaded layer. The snapshot includes visible layers that were
    ''' left out of the checkbox list because they are empty.
    ''' </summary>
    Private Sub BuildVisibleLayerCollection()
        If cintVisibleLayerNumbers.Count <> 0 Then cintVisibleLayerNumbers.Clear()

        With CAM
            For intLayerloop As Int32 = 1 To .GetHighestLoadedLayer
                If .LayerVisible(intLayerloop) = IsTrue Then
                    cintVisibleLayerNumbers.Add(intLayerloop)
                End If
            Next
        End With

    End Sub
    ''' <summary>
    ''' Makes exactly the snapshotted layers visible and hides all other loaded layers.
    ''' </summary>
    Private Sub SetLayerVisibilityAccordingToOriginalSettings()
        With CAM
            For intCurrentLayerLoop As Int32 = 1 To .GetHighestLoadedLayer
                If cintVisibleLayerNumbers.Contains(intCurrentLayerLoop) Then
                    .LayerVisible(intCurrentLayerLoop) = IsTrue
                Else
                    .LayerVisible(intCurrentLayerLoop) = IsFalse
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Returns "OK", "No Board Outline", "Invalid Board Outline" or "Aborted", and the button
    ''' handler ignores the result. If the list was never refreshed, the snapshot is empty, nothing
    ''' is clipped and "No layers were modified." is shown.
    ''' </summary>
    Private Function ClipLayersToBoardOutline() As String
        Dim strResults As String = "OK"

        'board outline layer
        If cboSelectBoardOutlineLayer.SelectedIndex = -1 Then
            MessageBox.Show("You must select a layer that" & vbNewLine & "contains your board outline.", "No Board Outline Identified", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return "No Board Outline"
        End If
        ' The combo holds trimmed names, which GetLayerNumber compares against trimmed layer
        ' names.
        Dim intBoardOutlineLayerNumber As Integer = GetLayerNumber(cboSelectBoardOutlineLayer.SelectedItem.ToString)
        ' On "OK", the trace layer built by the check is kept and holds the outline polygon that
        ' clipping uses.
        Dim strBoardOutlineResults As String = BoardOutlineResults(intBoardOutlineLayerNumber) 'Need to conver board outline to polygon sometimes
        Select Case strBoardOutlineResults
            Case "OK"
            Case Else
                MessageBox.Show(strBoardOutlineResults, "Invalid Board Outline", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return "Invalid Board Outline"
        End Select

        'Layer tracking variables
        Dim intBoardOutlineLayerPolygon, intBoardOutlineLayer, intLayerCopies As Int32

        'layers that were modified
        Dim colModifiedLayers As New ObjectModel.Collection(Of String)


        'building board outline polygon
        With CAM
            'NOTE: DO NOT USE THE LAYER HIGHLIGHTING DURING THIS TEST, LAYER HIGHLIGHTING CREATES EXTRA LAYERS!!!
            intBoardOutlineLayer = .GetHighestLoadedLayer
            ' The outline check added its trace layer one above the layers loaded before it, so
            ' the current highest layer is that trace layer. Two scratch layers follow. For
            ' example, with layers 1–8 and trace layer 9, the polygon layer is 10, the copies
            ' layer is 11, and the loop covers 1–8.
            intBoardOutlineLayerPolygon = .GetHighestLoadedLayer + 1
            intLayerCopies = .GetHighestLoadedLayer + 2

            'set up repeatable selection parameters
            .LayerVisible(intBoardOutlineLayerPolygon) = IsTrue 'rout layer must be visible for selection
            ' Selections are limited to the current layer and take any element, so each
            ' SelectGlobalEx("New") grabs everything on one layer.
            .OnlyCurrentLayer = IsTrue
            .OnlyCurrentDCode = IsFalse
            .OnlyCurrentNet = IsFalse
            .SelectionCriterion = "Any"

            ' Stops one short of the highest layer so the trace layer is not clipped. The outline
            ' source layer and layers hidden at snapshot time are skipped.
            For intLoop As Int32 = 1 To .GetHighestLoadedLayer - 1
                If intLoop = intBoardOutlineLayerNumber Then Continue For 'Can't clip board outline layer to the board outline
                If Not cintVisibleLayerNumbers.Contains(intLoop) Then Continue For 'not visible layer, skip it
                ' Both scratch layers are emptied before each layer, so leftovers from the
                ' previous layer do not reach ClipToPoly.
                .MakeOnlyVisibleLayers(intBoardOutlineLayerPolygon.ToString & ", " & intLayerCopies.ToString)
                .CurrentLayer = intBoardOutlineLayerPolygon
                .SelectGlobalEx("New")
                .DeleteSelected()

                .CurrentLayer = intLayerCopies
                .SelectGlobalEx("New")
                .DeleteSelected()


                ' Copies every element of the current layer onto the second scratch layer, then
                ' names the third scratch layer after it so results are labelled with the source
                ' layer.
                .CurrentLayer = intLoop
                .MakeOnlyVisibleLayers(intLoop.ToString & ", " & intBoardOutlineLayerPolygon.ToString)
                .SelectGlobalEx("New")
                .ReplicateSelected(intBoardOutlineLayerPolygon)

                .LayerName(intLayerCopies) = "Copy of " & .LayerName(intLoop)
                .CurrentLayer = intBoardOutlineLayerPolygon
                .MakeOnlyVisibleLayers(intBoardOutlineLayer.ToString & ", " & intBoardOutlineLayerPolygon.ToString & ", " & intLayerCopies.ToString)

                ' A nonzero result means elements were flagged for this layer. The source layer
                ' and the copies layer are then shown so the user can see what is selected before
                ' answering.
                Dim intNumberOfOpens As Int32 = .ClipToPoly(IsTrue, dblClipMargin, intBoardOutlineLayer, intBoardOutlineLayerPolygon, intLayerCopies)
                If intNumberOfOpens <> 0 Then
                    .MakeOnlyVisibleLayers(intBoardOutlineLayerNumber.ToString & ", " & intLayerCopies.ToString)
                    Select Case MessageBox.Show("One or more elements on the" & vbNewLine & "layer named:" & vbNewLine & vbNewLine & .LayerName(intLoop) & vbNewLine & vbNewLine & "either intersect or are located" & vbNewLine & "outside the Board Outline layer." & vbNewLine & vbNewLine & "Do you want to delete the" & vbNewLine & "selected elements?", "Clip Elements?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        Case DialogResult.Yes
                            ' Deletes the current selection, which is whatever ClipToPoly left
                            ' selected.
                            .DeleteSelected()

                            'recreate the layer to preserve the original rout
                            Dim strLayerName As String = .LayerName(intLoop)
                            ' The negative and scratch flags are read before the layer is deleted.
                            ' The layer is then rebuilt by replicating everything on the copies
                            ' layer back into the same number, and both flags are reapplied.
                            Dim intNegativeFlag As Int32 = .LayerNegative(intLoop)
                            Dim intScratchFlag As Int32 = .LayerScratch(intLoop)

                            .LayerDelete(intLoop, "All", IsTrue)
                            .MakeOnlyVisibleLayers(intLoop.ToString & ", " & intLayerCopies.ToString)
                            .CurrentLayer = intLayerCopies
                            .SelectGlobalEx("New")
                            .ReplicateSelected(intLoop)
                            .LayerNegative(intLoop) = intNegativeFlag
                            .LayerScratch(intLoop) = intScratchFlag

                            ' The name is read after the rebuild, from the recreated layer.
                            colModifiedLayers.Add(.LayerName(intLoop)) ' this layer was modified

                        Case DialogResult.No
                            'continues to next layer

                        Case DialogResult.Cancel
                            'Script aborted, delete intermediate layers
                            .LayerDelete(intBoardOutlineLayer, "All", IsFalse)
                            ' On Cancel all three scratch layers are removed. Layers already
                            ' rebuilt earlier in the loop keep their changes.
                            .LayerDelete(intBoardOutlineLayerPolygon, "All", IsFalse)
                            .LayerDelete(intLayerCopies, "All", IsFalse)

                            'restore original layers
                            Call SetLayerVisibilityAccordingToOriginalSettings()
                            ' Leaves layer 1 current and zooms to show everything.
                            .CurrentLayer = 1
                            .ZoomShowAll()

                            Return "Aborted"
                    End Select

                End If


            Next

            'delete temp layers
            .LayerDelete(intBoardOutlineLayer, "All", IsFalse)
            ' Normal finish: the same three scratch layers are removed before visibility is
            ' restored from the snapshot.
            .LayerDelete(intBoardOutlineLayerPolygon, "All", IsFalse)
            .LayerDelete(intLayerCopies, "All", IsFalse)

            'restore the original layers
            Call SetLayerVisibilityAccordingToOriginalSettings()
            .CurrentLayer = 1
            .ZoomShowAll()

            'show which layers were chnaged
            Dim strModifiedLayers As String = ""
            ' Joins the modified names with new lines for the summary message.
            For Each strName As String In colModifiedLayers
                If strModifiedLayers = "" Then
                    strModifiedLayers = strName
                Else
                    strModifiedLayers = strModifiedLayers & vbNewLine & strName
                End If
            Next
            If strModifiedLayers <> "" Then
                MessageBox.Show("The following layers were modified:" & vbNewLine & vbNewLine & strModifiedLayers, "Layers Modified", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("No layers were modified.", "No Changes", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End With

        Return strResults

    End Function
    ''' <summary>
    ''' Checks the outline by copying it to a trace layer one above the highest loaded layer and
    ''' recoding it to a new D-code found from 5000 upward. It then dissolves routing groups and
    ''' requires a single counted path or at least one closed path. Finally it converts the result
    ''' to polygons. On failure it deletes the trace layer and returns the message text; on "OK" the
    ''' trace layer is kept.
    ''' </summary>
    Private Function BoardOutlineResults(ByVal intBoardOutlineLayerNumber As Int32) As String
        '*** this function reuires the board outline layer and at least 1 spare blank layer be visible

        Dim strResults As String = "OK"

        With CAM
            .MessagesMode = "Interactive"
            .OnlyCurrentLayer = IsTrue
            .OnlyCurrentDCode = IsFalse
            .OnlyCurrentNet = IsFalse
            .SelectionCriterion = "Any"
            Dim intTempDCode As Int32 = .FirstNewDCodeStartingAt(5000)


            .MakeOnlyVisibleLayers(intBoardOutlineLayerNumber.ToString)
            .CurrentLayer = intBoardOutlineLayerNumber

            'dessolve rout layer to save the rout path
            .SelectGlobalEx("New")
            Dim intTraceLayer As Int32 = .GetHighestLoadedLayer + 1
            .LayerVisible(intTraceLayer) = IsTrue
            .ReplicateSelected(intTraceLayer) 'copy all selected rout to dummy layer
            .CurrentLayer = intTraceLayer
            ' Gives the temporary D-code a fixed shape definition before the copied outline is
            ' recoded to it.
            .DCodeShape(intTempDCode) = "F, ID=10000, Polarity=Auto"
            .SelectGlobalEx("New")
            .TranscodeSelected(intTempDCode)

            .CurrentLayer = intTraceLayer
            .SelectGlobalEx("New")
            .RoutingGroupToPaths() 'disolve selected routs

            'check to see how many routing groups there really are
            .SelectGlobalEx("New")
            Dim intNumberRoutPaths As Int32 = 0
            Dim strSelectedRoutingPaths As String = .SelectedRoutingPaths
            ' The result is split on every comma, so coordinate fragments become pieces too. Each
            ' piece is split on "=", and only a piece whose left side is "count" (any case) is
            ' read.
            Dim strSelectedPaths() As String = strSelectedRoutingPaths.Split(","c) ' "RoutingPath[15]=(0.000,-2.200,2.410,-2.200,2.410,1.850,0.000,1.850,0.000,-2.200), RoutingPath[16]=(5.490,-0.400,1.970,-0.400,1.970,-1.370,5.490,-1.370,5.490,-0.400), RoutingPath[United2]=(0.000,0.000)"
            For intPathLoop As Int32 = 0 To strSelectedPaths.GetUpperBound(0)
                Dim strPath As String = strSelectedPaths(intPathLoop)
                Dim strItem() As String = strPath.Split("="c)
                Dim blnFoundNumberPathGroups As Boolean = False
                For intGroupLoop As Int32 = 0 To strItem.GetUpperBound(0)
                    'Must check for count, if count not available that no rout adds must be found
                    If strItem(0).Trim.ToLower = "count" Then
                        blnFoundNumberPathGroups = True
                        Try

                            ' A count other than 1 fails with "Multiple rout paths found.". A
                            ' count that is not numeric fails through the Catch, which shows the
                            ' exception text.
                            intNumberRoutPaths = CInt(strItem(1).Trim)
                            Select Case intNumberRoutPaths
                                Case 1
                                Case Else
                                    strResults = "Multiple rout paths found."
                                    .LayerDelete(intTraceLayer, "All", IsFalse)
                                    .CurrentLayer = 1
                                    .SelectionCriterion = "Any"
                                    Return strResults
                            End Select

                        Catch ex As Exception
                            MessageBox.Show(ex.Message)
                            Return "Could not convert rout path count variable to an integer."
                        End Try
                        Exit For
                    End If
                Next

                'If above loop completed without exiting it must mean that count was not available
                If Not blnFoundNumberPathGroups Then
                    ' Any piece without a count entry triggers this closed-path check. So when the
                    ' first piece has no count, the outcome is decided here, before later pieces
                    ' are looked at.
                    .SelectionCriterion = "ClosedPaths"
                    .SelectGlobalEx("New")
                    strSelectedRoutingPaths = .SelectedRoutingPaths
                    If strSelectedRoutingPaths <> "" Then
                        Exit For 'have closed path no more test needed
                    Else
                        .LayerDelete(intTraceLayer, "All", IsFalse)
                        .CurrentLayer = 1
                        .SelectionCriterion = "Any"
                        Return "No closed path found on" & vbNewLine & "Board Outline layer."
                    End If
                End If
            Next


            'convert rout path to polygon
            .CurrentLayer = intTraceLayer
            ' Resets the selection to any element, ungroups the paths back to traces and recodes
            ' them again before the polygon conversion.
            .SelectionCriterion = "Any"
            .SelectGlobalEx("New")
            .RoutingUngroupToTraces()
            .SelectGlobalEx("New")
            .TranscodeSelected(intTempDCode)
            ' Converts with zero tolerance first. A nonzero result is accepted as is, and only a
            ' result of 0 goes on to retry.
            Dim intNumberOfPolygons As Int32 = .FToPolygons(0.0, 0)
            Dim intNewNumberOfPolygons As Int32 = 0

            Select Case intNumberOfPolygons
                Case 0
                    Dim dblF2PTolerance As Double = 0.0
                    ' Retries with the tolerance raised by 0.002 each pass until it reaches about
                    ' 0.01. Setting the tolerance to 16 after a success ends the loop.
                    While dblF2PTolerance < 0.01
                        .SelectGlobalEx("New")
                        dblF2PTolerance = dblF2PTolerance + 0.002
                        intNewNumberOfPolygons = .FToPolygons(dblF2PTolerance, 0)
                        If intNewNumberOfPolygons <> 0 Then dblF2PTolerance = 16.0
                    End While

                    If intNewNumberOfPolygons = 0 Then
                        .LayerDelete(intTraceLayer, "All", IsFalse)
                        .CurrentLayer = 1
                        .SelectionCriterion = "Any"
                        Return "The script tries to convert" & vbNewLine & "the board outline to a polygon" & vbNewLine & "using a maximum tolerance of 0.015""." & vbNewLine & vbNewLine & "The board outline could not" & vbNewLine & "be converted to a polygon" & vbNewLine & "with this tolerance." & vbNewLine & vbNewLine & "Most likely, this means there" & vbNewLine & "is an open in the board outline." & vbNewLine & vbNewLine & "You must create a valid board" & vbNewLine & "outline to use this script."
                    End If


            End Select


        End With
        Return strResults
    End Function
    'Generic function to get a CAMMaster layer number from the layer name
    Private Function GetLayerNumber(ByVal strLayerName As String) As Int32
        ' Returns -1 when no layer matches. Layer names are trimmed, but the argument is not and
        ' the comparison is case-sensitive.
        GetLayerNumber = -1
        With CAM
            For intFindLayer As Int32 = 1 To .GetHighestLoadedLayer
                If .LayerName(intFindLayer).Trim = strLayerName Then
                    Return intFindLayer
                End If
            Next
        End With
    End Function
#End Region

End Class
