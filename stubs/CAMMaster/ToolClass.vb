' A plain stand-in for the CAM host program's automation class, not the host program itself.
' It runs inside the calling process and holds one job in memory for the whole process: every
' ToolClass attaches to that one job. It has only the members that the scripts call, and each
' does its work on the job's data. Flags are Int32, 1 on and 0 off.

''' <summary>
''' The host's automation class, as the scripts drive it.
''' </summary>
Public Class ToolClass

    Private Const Flash As String = "Flash"
    Private Const Trace As String = "Trace"
    Private Const RoutingPath As String = "RoutingPath"
    Private Const Polygon As String = "Polygon"
    ''' <summary>The D-code that elements read from a job file take.</summary>
    Private Const LoadedDCode As Int32 = 10
    Private Const Epsilon As Double = 0.000000001

    Private Class Element
        Public Kind As String
        Public Points As New List(Of Double())
        Public DCode As Int32
        Public Selected As Boolean

        Public Function Copy() As Element
            Return New Element With {.Kind = Kind, .Points = New List(Of Double())(Points), .DCode = DCode}
        End Function
    End Class

    Private Class Layer
        Public Name As String = ""
        Public Type As String = ""
        Public Visible As Int32
        Public Negative As Int32
        Public Scratch As Int32
        Public Elements As New List(Of Element)

        Public ReadOnly Property Loaded As Boolean
            Get
                Return Name <> "" OrElse Elements.Count <> 0
            End Get
        End Property
    End Class

#Region "The one job of this process"
    Private Shared Layers As New SortedDictionary(Of Int32, Layer)
    Private Shared DCodes As New Dictionary(Of Int32, String)
    Private Shared intCurrentLayer As Int32 = 1
    Private Shared intOnlyCurrentLayer As Int32 = 0
    Private Shared intOnlyCurrentDCode As Int32 = 0
    Private Shared intOnlyCurrentNet As Int32 = 0
    Private Shared strSelectionCriterion As String = "Any"
    Private Shared strMessagesMode As String = ""

    ''' <summary>
    ''' On first use the job that CAMMASTER_JOB names is opened; with none set, nothing is loaded.
    ''' </summary>
    Shared Sub New()
        Dim strJob As String = Environment.GetEnvironmentVariable("CAMMASTER_JOB")
        If strJob <> "" Then OpenJob(strJob)
    End Sub

    ''' <summary>
    ''' Opens a job file as the host's File > Open would: "LAYER type visible name" starts a layer,
    ''' "FLASH x y" and "TRACE x1 y1 x2 y2" add elements to it, "#" starts a comment.
    ''' </summary>
    Public Shared Sub OpenJob(ByVal strPath As String)
        Layers.Clear()
        DCodes.Clear()
        intCurrentLayer = 1
        Dim lyr As Layer = Nothing
        For Each strLine As String In IO.File.ReadAllLines(strPath)
            Dim strWords() As String = strLine.Split(New Char() {" "c, ControlChars.Tab}, 4, StringSplitOptions.RemoveEmptyEntries)
            If strWords.Length = 0 OrElse strWords(0).StartsWith("#") Then Continue For
            Select Case strWords(0).ToUpperInvariant
                Case "LAYER"
                    lyr = New Layer With {.Type = strWords(1), .Visible = CInt(strWords(2)), .Name = strWords(3).Trim}
                    Layers(Layers.Count + 1) = lyr
                Case "FLASH", "TRACE"
                    Dim dblValues() As Double = strLine.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries).Skip(1).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray
                    Dim el As New Element With {.Kind = If(strWords(0).ToUpperInvariant = "FLASH", Flash, Trace), .DCode = LoadedDCode}
                    For intValue As Int32 = 0 To dblValues.Length - 2 Step 2
                        el.Points.Add(New Double() {dblValues(intValue), dblValues(intValue + 1)})
                    Next
                    lyr.Elements.Add(el)
                Case Else
                    Throw New IO.InvalidDataException("Unknown line in job file: " & strLine)
            End Select
        Next
    End Sub

    ''' <summary>An existing layer, or a blank one that is not added to the job.</summary>
    Private Shared Function Peek(ByVal intLayer As Int32) As Layer
        If Layers.ContainsKey(intLayer) Then Return Layers(intLayer)
        Return New Layer
    End Function

    ''' <summary>An existing layer, or a new one added to the job.</summary>
    Private Shared Function Take(ByVal intLayer As Int32) As Layer
        If Not Layers.ContainsKey(intLayer) Then Layers(intLayer) = New Layer
        Return Layers(intLayer)
    End Function

    Private Shared Function AllElements() As IEnumerable(Of Element)
        Return Layers.Values.SelectMany(Function(lyr) lyr.Elements)
    End Function

    Private Shared Function SelectedElements() As List(Of Element)
        Return AllElements.Where(Function(el) el.Selected).ToList
    End Function

    Private Shared Sub ClearSelection()
        For Each el As Element In AllElements()
            el.Selected = False
        Next
    End Sub
#End Region

#Region "Window and process"
    ''' <summary>The stand-in has no window.</summary>
    Public Sub Minimize(ByVal intMinimize As Int32)
    End Sub

    ''' <summary>The stand-in runs inside the calling process.</summary>
    Public Function GetProcessID() As Int32
        Return Process.GetCurrentProcess.Id
    End Function

    ''' <summary>Shows the whole job: one line per loaded layer on standard output.</summary>
    Public Sub ZoomShowAll()
        For Each kv As KeyValuePair(Of Int32, Layer) In Layers
            If Not kv.Value.Loaded Then Continue For
            Dim strCounts As String = GetLayerElementCounts(kv.Key)
            Console.WriteLine("Layer {0}: {1}, visible={2}, {3}", kv.Key, kv.Value.Name, kv.Value.Visible, If(strCounts = "", "no elements", strCounts))
        Next
    End Sub
#End Region

#Region "Layers"
    Public Function GetHighestLoadedLayer() As Int32
        Return Layers.Where(Function(kv) kv.Value.Loaded).Select(Function(kv) kv.Key).DefaultIfEmpty(0).Max
    End Function

    Public Property LayerName(ByVal intLayer As Int32) As String
        Get
            Return Peek(intLayer).Name
        End Get
        Set(ByVal value As String)
            Take(intLayer).Name = value
        End Set
    End Property

    Public ReadOnly Property LayerType(ByVal intLayer As Int32) As String
        Get
            Return Peek(intLayer).Type
        End Get
    End Property

    Public Property LayerVisible(ByVal intLayer As Int32) As Int32
        Get
            Return Peek(intLayer).Visible
        End Get
        Set(ByVal value As Int32)
            Take(intLayer).Visible = value
        End Set
    End Property

    Public Property LayerNegative(ByVal intLayer As Int32) As Int32
        Get
            Return Peek(intLayer).Negative
        End Get
        Set(ByVal value As Int32)
            Take(intLayer).Negative = value
        End Set
    End Property

    Public Property LayerScratch(ByVal intLayer As Int32) As Int32
        Get
            Return Peek(intLayer).Scratch
        End Get
        Set(ByVal value As Int32)
            Take(intLayer).Scratch = value
        End Set
    End Property

    ''' <summary>"" for a layer without elements, else for example "Flashes=2, Traces=1".</summary>
    Public Function GetLayerElementCounts(ByVal intLayer As Int32) As String
        Dim strCounts As New List(Of String)
        For Each strKind As String In New String() {Flash, Trace, RoutingPath, Polygon}
            Dim intCount As Int32 = Peek(intLayer).Elements.Where(Function(el) el.Kind = strKind).Count
            If intCount <> 0 Then strCounts.Add(strKind & If(strKind = Flash, "es", "s") & "=" & intCount.ToString)
        Next
        Return String.Join(", ", strCounts)
    End Function

    ''' <summary>The listed layers, such as "3, 7", become visible and all others hidden.</summary>
    Public Sub MakeOnlyVisibleLayers(ByVal strLayers As String)
        Dim intListed As List(Of Int32) = strLayers.Split(","c).Select(Function(s) CInt(s.Trim)).ToList
        For Each kv As KeyValuePair(Of Int32, Layer) In Layers
            kv.Value.Visible = If(intListed.Contains(kv.Key), 1, 0)
        Next
        For Each intLayer As Int32 In intListed
            Take(intLayer).Visible = 1
        Next
    End Sub

    ''' <summary>
    ''' Removes the layer's elements and clears its negative and scratch flags; unless kept, the
    ''' layer itself goes too.
    ''' </summary>
    Public Sub LayerDelete(ByVal intLayer As Int32, ByVal strWhat As String, ByVal intKeepLayer As Int32)
        If Not Layers.ContainsKey(intLayer) Then Return
        If intKeepLayer = 1 Then
            With Layers(intLayer)
                .Elements.Clear()
                .Negative = 0
                .Scratch = 0
            End With
        Else
            Layers.Remove(intLayer)
        End If
    End Sub
#End Region

#Region "Selection settings"
    Public WriteOnly Property CurrentLayer As Int32
        Set(ByVal value As Int32)
            intCurrentLayer = value
        End Set
    End Property

    Public WriteOnly Property OnlyCurrentLayer As Int32
        Set(ByVal value As Int32)
            intOnlyCurrentLayer = value
        End Set
    End Property

    Public WriteOnly Property OnlyCurrentDCode As Int32
        Set(ByVal value As Int32)
            intOnlyCurrentDCode = value
        End Set
    End Property

    Public WriteOnly Property OnlyCurrentNet As Int32
        Set(ByVal value As Int32)
            intOnlyCurrentNet = value
        End Set
    End Property

    ''' <summary>"Any", or "ClosedPaths" for routing paths that end where they start.</summary>
    Public WriteOnly Property SelectionCriterion As String
        Set(ByVal value As String)
            strSelectionCriterion = value
        End Set
    End Property

    Public WriteOnly Property MessagesMode As String
        Set(ByVal value As String)
            strMessagesMode = value
        End Set
    End Property
#End Region

#Region "Selection and editing"
    ''' <summary>
    ''' Drops the old selection and selects every element on the visible layers (only the current
    ''' layer while OnlyCurrentLayer is 1) that meets the selection criterion.
    ''' </summary>
    Public Sub SelectGlobalEx(ByVal strMode As String)
        ClearSelection()
        For Each kv As KeyValuePair(Of Int32, Layer) In Layers
            If kv.Value.Visible <> 1 Then Continue For
            If intOnlyCurrentLayer = 1 AndAlso kv.Key <> intCurrentLayer Then Continue For
            For Each el As Element In kv.Value.Elements
                el.Selected = strSelectionCriterion <> "ClosedPaths" OrElse (el.Kind = RoutingPath AndAlso el.Points.Count > 3 AndAlso Near(el.Points(0), el.Points.Last, 0))
            Next
        Next
    End Sub

    Public Sub DeleteSelected()
        For Each lyr As Layer In Layers.Values
            lyr.Elements.RemoveAll(Function(el) el.Selected)
        Next
    End Sub

    ''' <summary>Copies of the selected elements onto the layer.</summary>
    Public Sub ReplicateSelected(ByVal intLayer As Int32)
        Dim copies As List(Of Element) = SelectedElements().Select(Function(el) el.Copy).ToList
        Take(intLayer).Elements.AddRange(copies)
    End Sub

    Public WriteOnly Property DCodeShape(ByVal intDCode As Int32) As String
        Set(ByVal value As String)
            DCodes(intDCode) = value
        End Set
    End Property

    ''' <summary>The first number from intStart on that no D-code definition and no element uses.</summary>
    Public Function FirstNewDCodeStartingAt(ByVal intStart As Int32) As Int32
        Dim intDCode As Int32 = intStart
        While DCodes.ContainsKey(intDCode) OrElse AllElements.Any(Function(el) el.DCode = intDCode)
            intDCode += 1
        End While
        Return intDCode
    End Function

    Public Sub TranscodeSelected(ByVal intDCode As Int32)
        For Each el As Element In SelectedElements()
            el.DCode = intDCode
        Next
    End Sub
#End Region

#Region "Routing paths and polygons"
    Private Shared Function Near(ByVal a() As Double, ByVal b() As Double, ByVal dblTolerance As Double) As Boolean
        Return Math.Sqrt((a(0) - b(0)) ^ 2 + (a(1) - b(1)) ^ 2) <= dblTolerance + Epsilon
    End Function

    ''' <summary>
    ''' Joins traces that meet end to end (within the tolerance) into chains of points, each with
    ''' the traces it is made of. A chain ends where no trace continues it or where it closes.
    ''' </summary>
    Private Shared Function Chains(ByVal traces As IEnumerable(Of Element), ByVal dblTolerance As Double) As List(Of (Points As List(Of Double()), Traces As List(Of Element)))
        Dim rest As New List(Of Element)(traces)
        Dim result As New List(Of (Points As List(Of Double()), Traces As List(Of Element)))
        While rest.Count <> 0
            Dim chain As (Points As List(Of Double()), Traces As List(Of Element)) = (New List(Of Double())(rest(0).Points), New List(Of Element) From {rest(0)})
            rest.RemoveAt(0)
            Dim blnGrew As Boolean = True
            While blnGrew AndAlso Not IsClosed(chain.Points, dblTolerance)
                blnGrew = False
                For Each tr As Element In rest
                    If Near(tr.Points(0), chain.Points.Last, dblTolerance) Then
                        chain.Points.Add(tr.Points(1))
                    ElseIf Near(tr.Points(1), chain.Points.Last, dblTolerance) Then
                        chain.Points.Add(tr.Points(0))
                    ElseIf Near(tr.Points(1), chain.Points(0), dblTolerance) Then
                        chain.Points.Insert(0, tr.Points(0))
                    ElseIf Near(tr.Points(0), chain.Points(0), dblTolerance) Then
                        chain.Points.Insert(0, tr.Points(1))
                    Else
                        Continue For
                    End If
                    chain.Traces.Add(tr)
                    rest.Remove(tr)
                    blnGrew = True
                    Exit For
                Next
            End While
            result.Add(chain)
        End While
        Return result
    End Function

    Private Shared Function IsClosed(ByVal points As List(Of Double()), ByVal dblTolerance As Double) As Boolean
        Return points.Count > 3 AndAlso Near(points(0), points.Last, dblTolerance)
    End Function

    ''' <summary>The selected traces that join end to end become one routing path per chain.</summary>
    Public Sub RoutingGroupToPaths()
        For Each lyr As Layer In Layers.Values
            Dim traces As List(Of Element) = lyr.Elements.Where(Function(el) el.Selected AndAlso el.Kind = Trace).ToList
            For Each chain As (Points As List(Of Double()), Traces As List(Of Element)) In Chains(traces, 0)
                lyr.Elements.Add(New Element With {.Kind = RoutingPath, .Points = chain.Points, .DCode = chain.Traces(0).DCode})
            Next
            lyr.Elements.RemoveAll(Function(el) traces.Contains(el))
        Next
    End Sub

    ''' <summary>"" when no routing path is selected, else "Count=N, RoutingPath[1]=(x,y,x,y,...), ...".</summary>
    Public ReadOnly Property SelectedRoutingPaths As String
        Get
            Dim paths As List(Of Element) = SelectedElements().Where(Function(el) el.Kind = RoutingPath).ToList
            If paths.Count = 0 Then Return ""
            Dim strItems As New List(Of String) From {"Count=" & paths.Count.ToString}
            For intPath As Int32 = 0 To paths.Count - 1
                Dim strValues As IEnumerable(Of String) = paths(intPath).Points.SelectMany(Function(p) p).Select(Function(v) v.ToString("0.000", CultureInfo.InvariantCulture))
                strItems.Add(String.Format("RoutingPath[{0}]=({1})", intPath + 1, String.Join(",", strValues)))
            Next
            Return String.Join(", ", strItems)
        End Get
    End Property

    ''' <summary>The selected routing paths go back into traces.</summary>
    Public Sub RoutingUngroupToTraces()
        For Each lyr As Layer In Layers.Values
            Dim paths As List(Of Element) = lyr.Elements.Where(Function(el) el.Selected AndAlso el.Kind = RoutingPath).ToList
            For Each path As Element In paths
                For intPoint As Int32 = 1 To path.Points.Count - 1
                    lyr.Elements.Add(New Element With {.Kind = Trace, .Points = New List(Of Double()) From {path.Points(intPoint - 1), path.Points(intPoint)}, .DCode = path.DCode})
                Next
                lyr.Elements.Remove(path)
            Next
        Next
    End Sub

    ''' <summary>
    ''' On the current layer, each chain of selected traces that closes within the tolerance
    ''' becomes one polygon. Returns how many were made.
    ''' </summary>
    Public Function FToPolygons(ByVal dblTolerance As Double, ByVal intMode As Int32) As Int32
        Dim lyr As Layer = Peek(intCurrentLayer)
        Dim intMade As Int32 = 0
        For Each chain As (Points As List(Of Double()), Traces As List(Of Element)) In Chains(lyr.Elements.Where(Function(el) el.Selected AndAlso el.Kind = Trace), dblTolerance)
            If Not IsClosed(chain.Points, dblTolerance) Then Continue For
            lyr.Elements.RemoveAll(Function(el) chain.Traces.Contains(el))
            lyr.Elements.Add(New Element With {.Kind = Polygon, .Points = chain.Points, .DCode = chain.Traces(0).DCode})
            intMade += 1
        Next
        Return intMade
    End Function

    Private Shared Function Inside(ByVal p() As Double, ByVal outline As List(Of Double())) As Boolean
        Dim blnInside As Boolean = False
        For intEdge As Int32 = 0 To outline.Count - 1
            Dim a() As Double = outline(intEdge)
            Dim b() As Double = outline((intEdge + 1) Mod outline.Count)
            If (a(1) > p(1)) <> (b(1) > p(1)) AndAlso p(0) < a(0) + (p(1) - a(1)) * (b(0) - a(0)) / (b(1) - a(1)) Then blnInside = Not blnInside
        Next
        Return blnInside
    End Function

    Private Shared Function EdgeDistance(ByVal p() As Double, ByVal outline As List(Of Double())) As Double
        Dim dblNearest As Double = Double.MaxValue
        For intEdge As Int32 = 0 To outline.Count - 1
            Dim a() As Double = outline(intEdge)
            Dim b() As Double = outline((intEdge + 1) Mod outline.Count)
            Dim dx As Double = b(0) - a(0)
            Dim dy As Double = b(1) - a(1)
            Dim t As Double = 0
            If dx <> 0 OrElse dy <> 0 Then t = Math.Max(0, Math.Min(1, ((p(0) - a(0)) * dx + (p(1) - a(1)) * dy) / (dx * dx + dy * dy)))
            dblNearest = Math.Min(dblNearest, Math.Sqrt((p(0) - a(0) - t * dx) ^ 2 + (p(1) - a(1) - t * dy) ^ 2))
        Next
        Return dblNearest
    End Function

    ''' <summary>
    ''' Copies every element of the source layer onto the target layer and counts the copies that
    ''' have a point outside the polygon of the polygon layer or nearer its edge than the margin.
    ''' With intSelect = 1 the selection becomes exactly those copies.
    ''' </summary>
    Public Function ClipToPoly(ByVal intSelect As Int32, ByVal dblMargin As Double, ByVal intPolygonLayer As Int32, ByVal intSourceLayer As Int32, ByVal intTargetLayer As Int32) As Int32
        Dim poly As Element = Peek(intPolygonLayer).Elements.FirstOrDefault(Function(el) el.Kind = Polygon)
        Dim outline As List(Of Double()) = If(poly Is Nothing, New List(Of Double()), poly.Points)
        Dim copies As List(Of Element) = Peek(intSourceLayer).Elements.Select(Function(el) el.Copy).ToList
        Take(intTargetLayer).Elements.AddRange(copies)
        Dim outside As List(Of Element) = copies.Where(Function(el) el.Points.Any(Function(p) Not Inside(p, outline) OrElse EdgeDistance(p, outline) < dblMargin)).ToList
        If intSelect = 1 Then
            ClearSelection()
            For Each el As Element In outside
                el.Selected = True
            Next
        End If
        Return outside.Count
    End Function
#End Region

End Class
