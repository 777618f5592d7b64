Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the host stand-in holds one job per process, so no test runs beside
''' another.
''' </summary>
Friend Module Helpers

    ''' <summary>Opens a job made of these lines in the host stand-in, as File > Open would.</summary>
    Friend Sub OpenJob(ParamArray strLines() As String)
        Dim strPath As String = IO.Path.GetTempFileName
        IO.File.WriteAllLines(strPath, strLines)
        CAMMaster.ToolClass.OpenJob(strPath)
        IO.File.Delete(strPath)
    End Sub

    ''' <summary>The main window, shown, with the margin the panel is to restore.</summary>
    Friend Function ShowMainForm(Optional ByVal dblSavedMargin As Double = 0.012) As CAMMaster_Sample_Scripts.MainForm
        CAMMaster_Sample_Scripts.My.MySettings.Default.ClipMargin = dblSavedMargin
        Dim frm As New CAMMaster_Sample_Scripts.MainForm
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' Runs act while a timer, ticking inside each modal loop, answers the dialogs it opens in
    ''' turn: a message box with the next answer, the about box with its OK button. Returns
    ''' "caption: text" for each dialog.
    ''' </summary>
    Friend Function Answering(ByVal act As Action, ParamArray answers() As DialogResult) As List(Of String)
        Dim said As New List(Of String)
        Dim queue As New Queue(Of DialogResult)(answers)
        Using tmr As New Timer With {.Interval = 50}
            AddHandler tmr.Tick,
                Sub()
                    For Each frm As Form In Application.OpenForms
                        If Not frm.Modal OrElse Not frm.Visible Then Continue For
                        Dim about As CAMMaster_Sample_Scripts.AboutBox1 = TryCast(frm, CAMMaster_Sample_Scripts.AboutBox1)
                        If about IsNot Nothing Then
                            said.Add(about.Text & ": " & about.LabelProductName.Text & ", " & about.LabelVersion.Text)
                            about.OKButton.PerformClick()
                        Else
                            ' The message box of the Windows Forms run-time here keeps its text in this field.
                            Dim text As FieldInfo = frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                            said.Add(frm.Text & ": " & CStr(text.GetValue(frm)))
                            frm.DialogResult = If(queue.Count = 0, DialogResult.OK, queue.Dequeue)
                        End If
                        Exit For
                    Next
                End Sub
            tmr.Start()
            act()
        End Using
        Return said
    End Function

End Module
