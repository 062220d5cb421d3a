' Stands in for the host program: sets every CallBackDefinitions member to a short function over the
' model and window state in HostModel. Each action prints what it did with the values it received.

''' <summary>
''' The host's side of the callbacks.
''' </summary>
Public Module HostCallbacks

    ''' <summary>
    ''' Copies the whole model into SAPData, as the host does before it opens a dialog.
    ''' </summary>
    Public Sub FillSAPData()
        ' SetCallBacks must run first, since every Get callback here is Nothing until then. Each
        ' callback writes a count and an array into the SAPData field pair. The count is the array
        ' length minus 1 because entry 0 is unused. For example, CoordSystems has 3 entries, so
        ' NumberCoordSystems becomes 2.
        With SAPData
            CallBackDefinitions.GetCoordSystems(.NumberCoordSystems, .CoordSystem)
            CallBackDefinitions.GetPointObjects(.NumberPointObjects, .PointObjects)
            CallBackDefinitions.GetHingeProps(.NumberHingeProps, .HingeProp)
            CallBackDefinitions.GetLoadPatterns(.NumberLoadPatterns, .LoadPattern)
            CallBackDefinitions.GetAnalysisCases(.NumberAnalysisCases, .AnalysisCase)
            CallBackDefinitions.GetCombos(.NumberCombos, .Combo)
            CallBackDefinitions.GetSolidObjects(.NumberSolidObjects, .SolidObjects)
            CallBackDefinitions.GetSolidProps(.NumberSolidProps, .SolidProp)
            ' The selection counts come straight from the host lists, with no callback. With the
            ' sample objects C1 and C2 are selected, giving 2, and only F1 is selected, giving 1.
            .NumberSelectedCableObjects = Cables.Where(Function(cable) cable.Selected).Count()
            .NumberSelectedFrameObjects = Frames.Where(Function(frame) frame.Selected).Count()
        End With
    End Sub

    ''' <summary>
    ''' Sets every callback, as the host does when it starts.
    ''' </summary>
    Public Sub SetCallBacks()
        ' Model data. The points are in GLOBAL, the present coordinate system of this host.
        CallBackDefinitions.GetCoordSystems = CopyOf(CoordSystems)
        ' Each CopyOf closure keeps a reference to its host array and clones it on every call, so
        ' each caller gets a new array object rather than the host's own.
        CallBackDefinitions.GetPointObjects = CopyOf(PointObjects)
        CallBackDefinitions.GetHingeProps = CopyOf(HingeProps)
        CallBackDefinitions.GetLoadPatterns = CopyOf(LoadPatterns)
        CallBackDefinitions.GetAnalysisCases = CopyOf(AnalysisCases)
        CallBackDefinitions.GetCombos = CopyOf(Combos)
        CallBackDefinitions.GetSolidObjects = CopyOf(SolidObjects)
        CallBackDefinitions.GetSolidProps = CopyOf(SolidProps)
        ' Any kind other than "CoordSystem" searches the hinge property names. The names come from
        ' SAPData, so FillSAPData must have run before this is called.
        CallBackDefinitions.GetIndex = Function(kind, number, name)
                                           Dim names = If(kind = "CoordSystem", SAPData.CoordSystem.Select(Function(c) c.csname), SAPData.HingeProp.Select(Function(h) h.name)).ToList()
                                           ' The search starts at 1 to skip the unused entry 0,
                                           ' and names match regardless of case. FindIndex gives
                                           ' -1 when there is no match.
                                           Dim index = names.FindIndex(1, Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
                                           ' A miss (-1) becomes 0, and so does an index past the
                                           ' given count. For example, "cyl1" with number 2
                                           ' returns 2, but with number 1 returns 0.
                                           Return If(index > number, 0, Math.Max(index, 0))
                                       End Function
        ' Writes the host's PresentCoordSystem, which is 1 (GLOBAL) in the sample.
        CallBackDefinitions.GetPresentCoordSystem = Sub(ByRef index As Integer) index = PresentCoordSystem
        ' The key is ignored.
        CallBackDefinitions.GetTranslation = Function(text, key) text ' English: the text itself
        ' Analysis
        CallBackDefinitions.GetSapResultsReady = Sub(ByRef ready As Boolean) ready = ResultsReady
        ' Reads the same flag that DoCreateAnalysisModel sets, so after a create this reports
        ' True.
        CallBackDefinitions.GetAnalysisModelReady = Sub(ByRef ready As Boolean) ready = AnalysisModelReady
        CallBackDefinitions.DoCreateAnalysisModel = Sub()
                                                        AnalysisModelReady = True
                                                        Report("Created the analysis model")
                                                    End Sub
        ' For a combo its index goes into both outputs, so comboFlag is not 0.
        CallBackDefinitions.GetCaseOrCombo = Function(name As String, ByRef number As Integer, ByRef comboFlag As Integer) As Boolean
                                                 ' Cases are searched before combos, so a name found
                                                 ' in both resolves to the case. The search starts at
                                                 ' index 1, and FindIndex returns -1 on a miss, which
                                                 ' fails the index > 0 test.
                                                 Dim index = Array.FindIndex(SAPData.AnalysisCase, 1, Function(c) c.name = name)
                                                 If index > 0 Then number = index : comboFlag = 0 : Return True
                                                 index = Array.FindIndex(SAPData.Combo, 1, Function(c) c.Name = name)
                                                 ' A combo index is always at least 1, so comboFlag
                                                 ' is nonzero. For example, "ENVE" gives number 2 and
                                                 ' comboFlag 2. When nothing matches, both outputs
                                                 ' keep the values the caller passed in.
                                                 If index > 0 Then number = index : comboFlag = index : Return True
                                                 Return False
                                             End Function
        ' The value is the step times the case's StepSize. For example, step 3 of a casetype 6
        ' case gives 0.3, and step 4 of a casetype 11 case gives 2.0.
        CallBackDefinitions.ConvertCaseStepNumberToX = Function(caseIndex, stepNumber) stepNumber * StepSize(caseIndex)
        ' This inverts ConvertCaseStepNumberToX: x / StepSize is rounded (Math.Round rounds
        ' midpoints to even) and then clamped to j1Step..j2Step. For example, 0.37 with step size
        ' 0.1 gives 3.7, rounded to 4. A value of 2.0 gives 20, which is clamped to j2Step 5.
        CallBackDefinitions.ConvertCaseXToStepNumber = Function(caseIndex, x) Math.Max(SAPData.AnalysisCase(caseIndex).j1Step,
                                                                                  Math.Min(SAPData.AnalysisCase(caseIndex).j2Step, CInt(Math.Round(x / StepSize(caseIndex)))))
        ' The case name is ignored. The step is clamped to 1..StageNames.Length - 1, so the empty
        ' entry 0 is never returned. Step 0 gives "Piers" and step 9 gives "Cables".
        CallBackDefinitions.GetStagedConstructionStepLabel = Function(caseName, stepNumber) StageNames(Math.Max(1, Math.Min(stepNumber, StageNames.Length - 1)))
        ' Display
        CallBackDefinitions.IsCurrentDisplayDeformedShape = Function() Display = "DeformedShape"
        CallBackDefinitions.IsCurrentDisplayJointReactions = Function() Display = "JointReactions"
        CallBackDefinitions.IsCurrentDisplaySolidStresses = Function() Display = "SolidStresses"
        ' In Auto scaling the host draws with a twentieth of the structure's length along X.
        CallBackDefinitions.DisplayDeformedShape = Sub(name, isPhase, phase, multi, stepNumber, scaling, factor, wire, cubic, draw, continuous, component, isAuto, min, max)
                                                       ' Changing factor alters only the lambda's copy, but
                                                       ' that new value is what gets stored. For the
                                                       ' sample's alive points, X runs from 0 to 20, so the
                                                       ' factor is (20 - 0) / 20 = 1.0.
                                                       If scaling = DisplayDeformedShapeViewModel.eScalingType.Auto Then factor = (StructureLimits()(0) - StructureLimits()(3)) / 20
                                                       ' The array order must match the indices 0..14 read
                                                       ' back in GetCurrentDisplayDeformedShape, so adding
                                                       ' an argument means changing both places.
                                                       DeformedShape = {name, isPhase, phase, multi, stepNumber, scaling, factor, wire, cubic, draw, continuous, component, isAuto, min, max}
                                                       Display = "DeformedShape" : Report("Current window shows the deformed shape", DeformedShape)
                                                   End Sub
        CallBackDefinitions.GetCurrentDisplayDeformedShape = Sub(ByRef name, ByRef isPhase, ByRef phase, ByRef multi, ByRef stepNumber, ByRef scaling, ByRef factor,
                                                                 ByRef wire, ByRef cubic, ByRef draw, ByRef continuous, ByRef component, ByRef isAuto, ByRef min, ByRef max)
                                                                 ' This returns the last stored settings whether or
                                                                 ' not the window still shows a deformed shape.
                                                                 name = DeformedShape(0) : isPhase = DeformedShape(1) : phase = DeformedShape(2) : multi = DeformedShape(3) : stepNumber = DeformedShape(4)
                                                                 scaling = DeformedShape(5) : factor = DeformedShape(6) : wire = DeformedShape(7) : cubic = DeformedShape(8) : draw = DeformedShape(9)
                                                                 continuous = DeformedShape(10) : component = DeformedShape(11) : isAuto = DeformedShape(12) : min = DeformedShape(13) : max = DeformedShape(14)
                                                             End Sub
        CallBackDefinitions.GetCurrentDisplayDeformedShapeScaleFactor = Function(ByRef factor As Double) As Boolean
                                                                            ' When the window shows something else, factor is
                                                                            ' left untouched and the result is False. This holds
                                                                            ' even though DeformedShape still holds the older
                                                                            ' settings, for example after DisplayJointReactions.
                                                                            If Display = "DeformedShape" Then factor = CDbl(DeformedShape(6))
                                                                            Return Display = "DeformedShape"
                                                                        End Function
        CallBackDefinitions.DisplayJointReactions = Sub(name, isPhase, phase, multi, stepNumber, displayType)
                                                        ' The six entries are stored in argument order,
                                                        ' which indices 0..5 of
                                                        ' GetCurrentDisplayJointReactions rely on.
                                                        JointReactions = {name, isPhase, phase, multi, stepNumber, displayType}
                                                        Display = "JointReactions" : Report("Current window shows joint reactions", JointReactions)
                                                    End Sub
        CallBackDefinitions.GetCurrentDisplayJointReactions = Sub(ByRef name, ByRef isPhase, ByRef phase, ByRef multi, ByRef stepNumber, ByRef displayType)
                                                                  name = JointReactions(0) : isPhase = JointReactions(1) : phase = JointReactions(2)
                                                                  multi = JointReactions(3) : stepNumber = JointReactions(4) : displayType = JointReactions(5)
                                                              End Sub
        CallBackDefinitions.DisplaySolidStresses = Sub(name, isPhase, phase, multi, stepNumber, isAuto, min, max, averaging, deformed, continuous, component, arrows)
                                                       ' The thirteen entries are stored in argument order,
                                                       ' which indices 0..12 of
                                                       ' GetCurrentDisplaySolidStresses rely on.
                                                       SolidStresses = {name, isPhase, phase, multi, stepNumber, isAuto, min, max, averaging, deformed, continuous, component, arrows}
                                                       Display = "SolidStresses" : Report("Current window shows solid stresses", SolidStresses)
                                                   End Sub
        CallBackDefinitions.GetCurrentDisplaySolidStresses = Sub(ByRef name, ByRef isPhase, ByRef phase, ByRef multi, ByRef stepNumber, ByRef isAuto, ByRef min, ByRef max,
                                                                 ByRef averaging, ByRef deformed, ByRef continuous, ByRef component, ByRef arrows)
                                                                 name = SolidStresses(0) : isPhase = SolidStresses(1) : phase = SolidStresses(2) : multi = SolidStresses(3) : stepNumber = SolidStresses(4)
                                                                 isAuto = SolidStresses(5) : min = SolidStresses(6) : max = SolidStresses(7) : averaging = SolidStresses(8)
                                                                 deformed = SolidStresses(9) : continuous = SolidStresses(10) : component = SolidStresses(11) : arrows = SolidStresses(12)
                                                             End Sub
        ' Stand-in of the host's group picker: it picks every group of the model.
        CallBackDefinitions.SelectGroupNames = Sub()
                                                   ' Cloning keeps Groups itself apart from
                                                   ' StressAveragingGroups. The dialog gets nothing
                                                   ' back through this callback.
                                                   StressAveragingGroups = CType(Groups.Clone(), String())
                                                   Report("Solid stresses are averaged over the groups", StressAveragingGroups)
                                               End Sub
        ' Window Settings
        CallBackDefinitions.Set2DView = Sub(plane, slice, isFrontFace)
                                            ' The entries are plane, slice and front face, the
                                            ' order GetCurrentWindow2DViewSettings reads at
                                            ' indices 0..2.
                                            View2D = {plane, slice, isFrontFace}
                                            Report("Current window shows the 2D view (plane, slice, front face)", View2D)
                                        End Sub
        CallBackDefinitions.GetCurrentWindow2DViewSettings = Sub(ByRef plane, ByRef slice, ByRef isFrontFace)
                                                                 plane = View2D(0) : slice = View2D(1) : isFrontFace = View2D(2)
                                                             End Sub
        ' This host has one window, so "all windows" is that window too.
        CallBackDefinitions.SetLimits = Sub(maxX, maxY, maxZ, minX, minY, minZ, ignore, plane, allWindows)
                                            ' The new array replaces Limits, which
                                            ' GetLimitsXAllYAllZAll compares against the current
                                            ' structure extent.
                                            Limits = {maxX, maxY, maxZ, minX, minY, minZ}
                                            IgnoreLimits = ignore : LimitsPlane = plane
                                            ' allWindows only changes the printed label; the
                                            ' stored limits are the same either way.
                                            Report(If(allWindows, "All windows", "Current window") & " limits (max XYZ, min XYZ, ignore, plane)", maxX, maxY, maxZ, minX, minY, minZ, ignore, plane)
                                        End Sub
        CallBackDefinitions.GetCurrentWindowLimitsSettings = Sub(ByRef maxX, ByRef maxY, ByRef maxZ, ByRef minX, ByRef minY, ByRef minZ, ByRef ignore, ByRef plane)
                                                                 ' Limits is stored in the order max X, Y, Z then min
                                                                 ' X, Y, Z, matching these output arguments.
                                                                 maxX = Limits(0) : maxY = Limits(1) : maxZ = Limits(2) : minX = Limits(3) : minY = Limits(4) : minZ = Limits(5)
                                                                 ignore = IgnoreLimits : plane = LimitsPlane
                                                             End Sub
        CallBackDefinitions.GetLimitsXAllYAllZAll = Sub(ByRef xAll, ByRef yAll, ByRef zAll)
                                                        Dim extent = StructureLimits()
                                                        ' An axis counts as "all" when the window's max is
                                                        ' at least the structure's max and its min is at
                                                        ' most the structure's min. Limits starts as
                                                        ' StructureLimits(), so all three are True until
                                                        ' SetLimits narrows them. For example, maxX 15
                                                        ' against an extent of 20 makes xAll False.
                                                        xAll = Limits(0) >= extent(0) AndAlso Limits(3) <= extent(3)
                                                        yAll = Limits(1) >= extent(1) AndAlso Limits(4) <= extent(4)
                                                        zAll = Limits(2) >= extent(2) AndAlso Limits(5) <= extent(5)
                                                    End Sub
        CallBackDefinitions.GetStructureLimits = Sub(ByRef maxX, ByRef maxY, ByRef maxZ, ByRef minX, ByRef minY, ByRef minZ)
                                                     ' The extent is recomputed on each call. With the
                                                     ' sample's alive points, max is (20, 6, 8) and min
                                                     ' is (0, 0, 0); the point (5, 5, 5) is not alive and
                                                     ' so is left out.
                                                     Dim extent = StructureLimits()
                                                     maxX = extent(0) : maxY = extent(1) : maxZ = extent(2) : minX = extent(3) : minY = extent(4) : minZ = extent(5)
                                                 End Sub
        ' Assign
        CallBackDefinitions.AssignCableMass = Sub(mass, applyOption)
                                                  For Each cable In Cables.Where(Function(c) c.Selected)
                                                      ' Add sums, Replace sets, and every other option
                                                      ' sets 0. For example, C1 starting at 0 becomes 2.5
                                                      ' after Add 2.5, and 5 after a second Add 2.5. The
                                                      ' unselected C3 is never touched.
                                                      cable.Mass = If(applyOption = eApplyOption.Add, cable.Mass + mass, If(applyOption = eApplyOption.Replace, mass, 0))
                                                      Report(applyOption.ToString() & " mass " & mass & " on cable " & cable.Name & ", its mass per length is now", cable.Mass)
                                                  Next
                                              End Sub
        CallBackDefinitions.AssignCableInsertionPoint = Sub(transformStiffness, csys, i1, i2, i3, j1, j2, j3)
                                                            For Each cable In Cables.Where(Function(c) c.Selected)
                                                                ' Each cable gets its own new six-element Offsets
                                                                ' array.
                                                                cable.TransformStiffness = transformStiffness : cable.OffsetCSys = csys : cable.Offsets = {i1, i2, i3, j1, j2, j3}
                                                                ' csys must be -1 or a valid index in
                                                                ' SAPData.CoordSystem, because it is used as an
                                                                ' array index here.
                                                                Report("Cable " & cable.Name & " end offsets I1..J3 in " & If(csys = -1, "Local", SAPData.CoordSystem(csys).csname) &
                                                                       ", transform stiffness " & transformStiffness, String.Join(", ", cable.Offsets))
                                                            Next
                                                        End Sub
        CallBackDefinitions.AssignFrameHingeOverwrites = Sub(autoSubdivide, relativeLength, doNotDropLoad)
                                                             For Each frame In Frames.Where(Function(f) f.Selected)
                                                                 ' Every selected frame receives the same three
                                                                 ' values.
                                                                 frame.AutoSubdivide = autoSubdivide : frame.RelativeLength = relativeLength : frame.DoNotDropLoad = doNotDropLoad
                                                                 Report("Frame " & frame.Name & " hinge overwrites (auto subdivide, relative length, do not drop load)", autoSubdivide, relativeLength, doNotDropLoad)
                                                             Next
                                                         End Sub
        CallBackDefinitions.AssignFrameHingeProperties = Sub(assign, applyOption)
                                                             For Each frame In Frames.Where(Function(f) f.Selected)
                                                                 ' Add keeps the frame's existing hinges 1..nhinge,
                                                                 ' with Skip(1) dropping the unused entry 0. Every
                                                                 ' other option starts from an empty list.
                                                                 Dim hinges = If(applyOption = eApplyOption.Add, frame.Hinges.Hinge.Skip(1).Take(frame.Hinges.nhinge).ToList(), New List(Of S_Hinge))
                                                                 ' Delete appends nothing, so the frame ends with no
                                                                 ' hinges. Any option other than Add or Delete acts
                                                                 ' as a replace. For example, F1 with 2 hinges plus
                                                                 ' an assign of 1 under Add ends with 3.
                                                                 If applyOption <> eApplyOption.Delete Then hinges.AddRange(assign.Hinge.Skip(1).Take(assign.nhinge))
                                                                 ' NewHingeAssign rebuilds the unused entry 0 and
                                                                 ' sets nhinge to the list's count.
                                                                 frame.Hinges = NewHingeAssign(hinges)
                                                                 ' A positive ipropass is printed as that hinge
                                                                 ' property's name and 0 as "Auto". For F1's starting
                                                                 ' hinges this gives "HM3 at 0.05" and "Auto at
                                                                 ' 0.95".
                                                                 Report(applyOption.ToString() & " hinges on frame " & frame.Name & ", its hinges are now",
                                                                        hinges.Select(Function(h) If(h.ipropass > 0, HingeProps(h.ipropass).name, "Auto") & " at " & h.drel).ToArray())
                                                             Next
                                                         End Sub
        CallBackDefinitions.FrameHingeAssignmentForForm = Sub(ByRef hingesExist As Boolean, ByRef frameHingeAssign As S_FrameHingeAssign)
                                                              Dim selected = Frames.Where(Function(f) f.Selected).ToList()
                                                              ' This is True only for exactly one selected frame
                                                              ' that has hinges; in the sample that is F1 with 2.
                                                              ' When it is False, frameHingeAssign keeps whatever
                                                              ' the caller passed.
                                                              hingesExist = selected.Count = 1 AndAlso selected(0).Hinges.nhinge > 0
                                                              If hingesExist Then frameHingeAssign = selected(0).Hinges.Clone()
                                                          End Sub
        ' Writes HostModel's DefaultHinge.
        CallBackDefinitions.GetDefaultHinge = Sub(ByRef hinge As S_Hinge) hinge = DefaultHinge
        ' Stand-in of the host's auto hinge form: the user accepts the hinge as shown, and False
        ' tells the dialog to keep it.
        CallBackDefinitions.ShowHingeDefAssignAutoForm = Sub(ByRef autoHinge As S_Hinge, ByRef haveChangedData As Boolean)
                                                             Report("Auto hinge form accepted (type, FEMA356 table and dof, Caltrans dof)", autoHinge.AutoHingeType,
                                                                    autoHinge.FEMA356.table, autoHinge.FEMA356.dof, autoHinge.Caltrans.dof)
                                                             ' autoHinge goes back unchanged, and False makes the
                                                             ' dialog keep it.
                                                             haveChangedData = False
                                                         End Sub
        ' Any type other than 1, including 0, gives "Caltrans".
        CallBackDefinitions.GetAutoHingeTypeString = Function(type) If(type = 1, "FEMA356", "Caltrans")
        ' table must be 0..5 to index FEMA356Tables; 0 gives the empty entry.
        CallBackDefinitions.GetAutoHingeFEMA356TableString = Function(table) FEMA356Tables(table)
        ' HingePropDof lines up with HingeProps by index: 1 gives "M3", 2 gives "P-M2-M3", and 3
        ' gives "M3".
        CallBackDefinitions.GetHingeTypeString = Function(index) HingePropDof(index)
        ' Adds up nhinge over the selected frames; in the sample only F1 is selected, so the total
        ' is 2.
        CallBackDefinitions.GetNumberHingesOnAllSelectedFrameObjects = Sub(ByRef number As Integer) number = Frames.Where(Function(f) f.Selected).Sum(Function(f) f.Hinges.nhinge)
    End Sub

#Region " Helpers "

    ' A Get callback that copies the host's array into the count and array passed.
    Private Function CopyOf(Of T)(ByVal items As T()) As CallBackDefinitions.GetListDelegate(Of T)
        ' The returned Sub keeps a reference to items and reads it on each call.
        Return Sub(ByRef number As Integer, ByRef copy As T())
                   copy = CType(items.Clone(), T())
                   ' The count excludes the unused entry 0, so 3 entries give 2. An empty array
                   ' would give -1.
                   number = items.Length - 1
               End Sub
    End Function

    ' The value along the case's output axis from one output step to the next: 0.1 sec for time
    ' history cases, 0.5 Cyc/sec for steady state cases, and 1 (step, mode or RMS number) otherwise.
    Private Function StepSize(ByVal caseIndex As Integer) As Double
        ' casetype values not named in these Case lines, such as 9, 10 or 12, fall to Case Else
        ' and give 1.
        Select Case SAPData.AnalysisCase(caseIndex).casetype
            Case 5 To 8 : Return 0.1
            Case 11 : Return 0.5
            Case Else : Return 1
        End Select
    End Function

    ' Prints what the host did and the values it did it with.
    Private Sub Report(ByVal action As String, ByVal ParamArray values() As Object)
        ' An Object() or String() passed on its own becomes the values array, so each of its
        ' elements is listed. With no values, only the action is printed.
        Console.WriteLine(action & If(values.Length > 0, ": " & String.Join(", ", values), ""))
    End Sub

#End Region

End Module
