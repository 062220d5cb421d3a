' Stands in for the host program: the small model the dialogs work on, the cable and frame objects
' with what the Assign dialogs give them, and the state of the host's current window.

''' <summary>
''' The host's model and window state. The Get callbacks copy the arrays (1-based, entry 0 unused)
''' into SAPData; the Assign and Display callbacks change the objects and the window state.
''' </summary>
Public Module HostModel

#Region " Model Data "

    Private ReadOnly Axes As Double(,) = {{0, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}}
    Public ReadOnly CoordSystems As S_CoordSystem() = {Nothing, New S_CoordSystem With {.csname = "GLOBAL", .alive = True, .CoordType = 1, .T = Axes},
                                                       New S_CoordSystem With {.csname = "CYL1", .alive = True, .CoordType = 2, .T = Axes, .Ux = 10}}
    ' A cable-stayed span in GLOBAL: deck, pylon top, anchors, and a deleted point.
    Public ReadOnly PointObjects As S_PointObject() = {Nothing, NewPoint(0, 0, 0), NewPoint(10, 0, 0), NewPoint(20, 0, 0),
                                                       NewPoint(10, 0, 8), NewPoint(0, 6, 0), NewPoint(20, 6, 0), NewPoint(5, 5, 5, False)}
    ' Two user-defined hinge properties and one generated for an auto hinge, and their degrees of freedom.
    Public ReadOnly HingeProps As S_HingeProp() = {Nothing, New S_HingeProp With {.name = "HM3", .alive = True},
                                                   New S_HingeProp With {.name = "HPMM", .alive = True}, New S_HingeProp With {.name = "F1H2", .alive = True, .generated = True}}
    Public ReadOnly HingePropDof As String() = {"", "M3", "P-M2-M3", "M3"}
    Public ReadOnly LoadPatterns As S_LoadPattern() = {Nothing, New S_LoadPattern With {.Name = "DEAD", .alive = True}, New S_LoadPattern With {.Name = "LIVE", .alive = True}}
    Public ReadOnly AnalysisCases As S_AnalysisCase() = NewAnalysisCases()
    Public ReadOnly Combos As S_Combo() = {Nothing, New S_Combo With {.Name = "COMB1", .alive = True, .resultsavailable = True},
                                           New S_Combo With {.Name = "ENVE", .alive = True, .resultsavailable = True, .doublevalue = True}}
    Public ReadOnly SolidObjects As S_SolidObject() = {Nothing, New S_SolidObject With {.alive = True}, New S_SolidObject With {.alive = True}}
    Public ReadOnly SolidProps As S_SolidProp() = {Nothing, New S_SolidProp With {.name = "SOLID1"}}
    Public ReadOnly Groups As String() = {"ALL", "DECK", "PYLON"}
    Public ReadOnly StageNames As String() = {"", "Piers", "Pylon", "Deck", "Cables"}
    Public ReadOnly FEMA356Tables As String() = {"", "Concrete Beams", "Concrete Columns", "Steel Beams", "Steel Columns", "Steel Braces"}
    ' A new auto hinge: FEMA356, table 1, M3.
    Public ReadOnly DefaultHinge As New S_Hinge With {.AutoHingeType = 1, .FEMA356 = New S_AutoHingeFEMA356 With {.table = 1, .dof = 2}}

#End Region

#Region " Cable and Frame Objects "

    ' A cable or frame object, whether it is selected, and what the Assign dialogs give it.
    Public Class HostObject
        Public Name As String, Selected As Boolean
        ' Cables: mass per length; end offsets I1, I2, I3, J1, J2, J3 in OffsetCSys (-1 local).
        Public Mass As Double, Offsets(5) As Double, OffsetCSys As Integer = -1, TransformStiffness As Boolean = True
        ' Frames: hinges and hinge overwrites.
        Public Hinges As S_FrameHingeAssign = NewHingeAssign({})
        Public AutoSubdivide As Boolean, RelativeLength As Double = 0.02, DoNotDropLoad As Boolean
    End Class

    Public ReadOnly Cables As New List(Of HostObject) From {New HostObject With {.Name = "C1", .Selected = True},
                                                            New HostObject With {.Name = "C2", .Selected = True}, New HostObject With {.Name = "C3"}}
    ' One frame is selected and it has hinges, so the hinge dialog can fill its form from it.
    Public ReadOnly Frames As New List(Of HostObject) From {New HostObject With {.Name = "F1", .Selected = True, .Hinges = NewHingeAssign({NewHinge(1, 0.05), NewHinge(0, 0.95)})},
                                                            New HostObject With {.Name = "F2"}, New HostObject With {.Name = "F3"}}

#End Region

#Region " Current Window "

    ' What the current window shows ("DeformedShape", "JointReactions" or "SolidStresses"), and the
    ' settings of the last display of each kind in the order of the display callback's arguments.
    Public Display As String = "DeformedShape"
    Public DeformedShape As Object() = {"LinStatic", False, 0.0, eMultiValueType.Steps, 1, DisplayDeformedShapeViewModel.eScalingType.Auto, 1.0,
                                        False, True, False, False, DisplayDeformedShapeViewModel.eContourComponent.Ux, True, 0.0, 0.0}
    Public JointReactions As Object() = {"LinStatic", False, 0.0, eMultiValueType.Steps, 1, DisplayJointReactionsViewModel.eDisplayType.Arrows}
    Public SolidStresses As Object() = {"LinStatic", False, 0.0, eMultiValueType.Steps, 1, True, 0.0, 0.0, DisplaySolidStressesViewModel.eStressAveraging.AtAllJoints,
                                        False, False, DisplaySolidStressesViewModel.eComponentStress.S11, False}
    Public StressAveragingGroups As String() = {"ALL"}
    ' The 2D view: plane, coordinate of the plane along its normal, front face.
    Public View2D As Object() = {Set2DViewViewModel.ePlane.XY, 0.0, True}
    ' The drawing limits MaxX, MaxY, MaxZ, MinX, MinY, MinZ, whether they are ignored, and their plane.
    Public Limits As Double() = StructureLimits()
    Public IgnoreLimits As Boolean, LimitsPlane As SetLimitsViewModel.ePlane = SetLimitsViewModel.ePlane.XY
    Public PresentCoordSystem As Integer = 1, ResultsReady As Boolean = True, AnalysisModelReady As Boolean = True

#End Region

#Region " Helpers "

    ' The extent of the alive points: MaxX, MaxY, MaxZ, MinX, MinY, MinZ.
    Public Function StructureLimits() As Double()
        Dim alive = PointObjects.Skip(1).Where(Function(p) p.alive).ToList()
        Return {alive.Max(Function(p) p.x), alive.Max(Function(p) p.y), alive.Max(Function(p) p.z),
                alive.Min(Function(p) p.x), alive.Min(Function(p) p.y), alive.Min(Function(p) p.z)}
    End Function

    Private Function NewPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double, Optional ByVal alive As Boolean = True) As S_PointObject
        Return New S_PointObject With {.alive = alive, .x = x, .y = y, .z = z}
    End Function

    ' One case of each type with results over steps 1 to 5 (one step for the linear static case), a
    ' staged construction case, and a case without results, which the dialogs leave out.
    Private Function NewAnalysisCases() As S_AnalysisCase()
        Dim cases As New List(Of S_AnalysisCase) From {Nothing}
        For Each type As eCaseType In [Enum].GetValues(GetType(eCaseType))
            cases.Add(New S_AnalysisCase With {.name = type.ToString(), .alive = True, .resultsavailable = True, .casetype = type, .atype = 1,
                                               .j1Step = 1, .j2Step = If(type = eCaseType.LinStatic, 1, 5)})
        Next
        cases.Add(New S_AnalysisCase With {.name = "Staged", .alive = True, .resultsavailable = True, .casetype = eCaseType.NLStatic, .atype = 3, .j1Step = 1, .j2Step = 4})
        cases.Add(New S_AnalysisCase With {.name = "NoResults", .alive = True, .casetype = eCaseType.LinStatic, .atype = 1, .j1Step = 1, .j2Step = 1})
        Return cases.ToArray()
    End Function

    ' A hinge at relative distance drel: of hinge property prop, or an auto hinge when prop is 0.
    Public Function NewHinge(ByVal prop As Integer, ByVal drel As Double) As S_Hinge
        Dim hinge As S_Hinge = If(prop = 0, DefaultHinge, New S_Hinge)
        hinge.ipropass = prop : hinge.drel = drel
        Return hinge
    End Function

    ' A hinge assignment holding the hinges given in entries 1 to nhinge.
    Public Function NewHingeAssign(ByVal hinges As IEnumerable(Of S_Hinge)) As S_FrameHingeAssign
        Dim assign As New S_FrameHingeAssign
        assign.Initialize()
        assign.nhinge = hinges.Count()
        assign.Hinge = assign.Hinge.Concat(hinges).ToArray()
        ReDim assign.hresult(assign.nhinge)
        Return assign
    End Function

#End Region

End Module
