''' <summary>
''' The callbacks through which the dialogs read the host program's model and hand the user's
''' choices back to it. The host sets every member before it creates a view model. Arrays are
''' 1-based, like those of SAPData.
''' </summary>
Public Class CallBackDefinitions

#Region " Delegate Types "

    ''' <summary>
    ''' Fills a count and a 1-based array of SAPData.
    ''' </summary>
    Public Delegate Sub GetListDelegate(Of T)(ByRef number As Integer, ByRef items() As T)

    ''' <summary>
    ''' Writes one value into the variable passed.
    ''' </summary>
    Public Delegate Sub GetValueDelegate(Of T)(ByRef value As T)

    Public Delegate Function GetCaseOrComboDelegate(ByVal name As String, ByRef number As Integer, ByRef comboFlag As Integer) As Boolean

    Public Delegate Function GetScaleFactorDelegate(ByRef scaleFactor As Double) As Boolean

    Public Delegate Sub DisplayDeformedShapeDelegate(ByVal caseComboName As String, ByVal isPhaseAngle As Boolean, ByVal phaseAngle As Double,
                                                     ByVal multiValueType As ViewModelBaseDisplayWithCaseComboSelection.eMultiValueType, ByVal stepNumber As Integer,
                                                     ByVal scalingType As DisplayDeformedShapeViewModel.eScalingType, ByVal scaleFactor As Double,
                                                     ByVal isWireShadow As Boolean, ByVal isCubicCurve As Boolean, ByVal drawContoursOnObjects As Boolean,
                                                     ByVal isContinuousContours As Boolean, ByVal contourComponent As DisplayDeformedShapeViewModel.eContourComponent,
                                                     ByVal isContourRangeAuto As Boolean, ByVal contourMin As Double, ByVal contourMax As Double)

    Public Delegate Sub GetCurrentDisplayDeformedShapeDelegate(ByRef caseComboName As String, ByRef isPhaseAngle As Boolean, ByRef phaseAngle As Double,
                                                               ByRef multiValueType As ViewModelBaseDisplayWithCaseComboSelection.eMultiValueType, ByRef stepNumber As Integer,
                                                               ByRef scalingType As DisplayDeformedShapeViewModel.eScalingType, ByRef scaleFactor As Double,
                                                               ByRef isWireShadow As Boolean, ByRef isCubicCurve As Boolean, ByRef drawContoursOnObjects As Boolean,
                                                               ByRef isContinuousContours As Boolean, ByRef contourComponent As DisplayDeformedShapeViewModel.eContourComponent,
                                                               ByRef isContourRangeAuto As Boolean, ByRef contourMin As Double, ByRef contourMax As Double)

    Public Delegate Sub DisplayJointReactionsDelegate(ByVal caseComboName As String, ByVal isPhaseAngle As Boolean, ByVal phaseAngle As Double,
                                                      ByVal multiValueType As ViewModelBaseDisplayWithCaseComboSelection.eMultiValueType, ByVal stepNumber As Integer,
                                                      ByVal displayType As DisplayJointReactionsViewModel.eDisplayType)

    Public Delegate Sub GetCurrentDisplayJointReactionsDelegate(ByRef caseComboName As String, ByRef isPhaseAngle As Boolean, ByRef phaseAngle As Double,
                                                                ByRef multiValueType As ViewModelBaseDisplayWithCaseComboSelection.eMultiValueType, ByRef stepNumber As Integer,
                                                                ByRef displayType As DisplayJointReactionsViewModel.eDisplayType)

    Public Delegate Sub DisplaySolidStressesDelegate(ByVal caseComboName As String, ByVal isPhaseAngle As Boolean, ByVal phaseAngle As Double,
                                                     ByVal multiValueType As ViewModelBaseDisplayWithCaseComboSelection.eMultiValueType, ByVal stepNumber As Integer,
                                                     ByVal isContourRangeAuto As Boolean, ByVal contourMin As Double, ByVal contourMax As Double,
                                                     ByVal stressAveraging As DisplaySolidStressesViewModel.eStressAveraging, ByVal showDeformedShape As Boolean,
                                                     ByVal showContinuousContours As Boolean, ByVal componentStress As DisplaySolidStressesViewModel.eComponentStress,
                                                     ByVal showSMaxAndSMidAndSMinAsArrows As Boolean)

    Public Delegate Sub GetCurrentDisplaySolidStressesDelegate(ByRef caseComboName As String, ByRef isPhaseAngle As Boolean, ByRef phaseAngle As Double,
                                                               ByRef multiValueType As ViewModelBaseDisplayWithCaseComboSelection.eMultiValueType, ByRef stepNumber As Integer,
                                                               ByRef isContourRangeAuto As Boolean, ByRef contourMin As Double, ByRef contourMax As Double,
                                                               ByRef stressAveraging As DisplaySolidStressesViewModel.eStressAveraging, ByRef showDeformedShape As Boolean,
                                                               ByRef showContinuousContours As Boolean, ByRef componentStress As DisplaySolidStressesViewModel.eComponentStress,
                                                               ByRef showSMaxAndSMidAndSMinAsArrows As Boolean)

    Public Delegate Sub GetCurrentWindow2DViewSettingsDelegate(ByRef plane As Set2DViewViewModel.ePlane, ByRef slice As Double, ByRef isFrontFace As Boolean)

    Public Delegate Sub SetLimitsDelegate(ByVal maxX As Double, ByVal maxY As Double, ByVal maxZ As Double,
                                          ByVal minX As Double, ByVal minY As Double, ByVal minZ As Double,
                                          ByVal ignoreLimitSettings As Boolean, ByVal plane As SetLimitsViewModel.ePlane, ByVal applyToAllWindows As Boolean)

    Public Delegate Sub GetCurrentWindowLimitsSettingsDelegate(ByRef maxX As Double, ByRef maxY As Double, ByRef maxZ As Double,
                                                               ByRef minX As Double, ByRef minY As Double, ByRef minZ As Double,
                                                               ByRef ignoreLimitSettings As Boolean, ByRef plane As SetLimitsViewModel.ePlane)

    Public Delegate Sub GetLimitsXAllYAllZAllDelegate(ByRef xAll As Boolean, ByRef yAll As Boolean, ByRef zAll As Boolean)

    Public Delegate Sub GetStructureLimitsDelegate(ByRef maxX As Double, ByRef maxY As Double, ByRef maxZ As Double,
                                                   ByRef minX As Double, ByRef minY As Double, ByRef minZ As Double)

    Public Delegate Sub AssignCableInsertionPointDelegate(ByVal transformStiffness As Boolean, ByVal csys As Integer,
                                                          ByVal offsetI1 As Double, ByVal offsetI2 As Double, ByVal offsetI3 As Double,
                                                          ByVal offsetJ1 As Double, ByVal offsetJ2 As Double, ByVal offsetJ3 As Double)

    Public Delegate Sub FrameHingeAssignmentForFormDelegate(ByRef hingesExist As Boolean, ByRef frameHingeAssign As S_FrameHingeAssign)

    Public Delegate Sub ShowHingeDefAssignAutoFormDelegate(ByRef autoHinge As S_Hinge, ByRef haveChangedData As Boolean)

#End Region

#Region " Model Data "

    ''' <summary>
    ''' The host copies its coordinate systems into the count and array passed.
    ''' </summary>
    Public Shared GetCoordSystems As GetListDelegate(Of S_CoordSystem)

    ''' <summary>
    ''' The host copies its point objects into the count and array passed, with coordinates in
    ''' the present coordinate system.
    ''' </summary>
    Public Shared GetPointObjects As GetListDelegate(Of S_PointObject)

    ''' <summary>
    ''' The host copies its hinge properties into the count and array passed.
    ''' </summary>
    Public Shared GetHingeProps As GetListDelegate(Of S_HingeProp)

    ''' <summary>
    ''' The host copies its load patterns into the count and array passed.
    ''' </summary>
    Public Shared GetLoadPatterns As GetListDelegate(Of S_LoadPattern)

    ''' <summary>
    ''' The host copies its analysis cases into the count and array passed.
    ''' </summary>
    Public Shared GetAnalysisCases As GetListDelegate(Of S_AnalysisCase)

    ''' <summary>
    ''' The host copies its load combinations into the count and array passed.
    ''' </summary>
    Public Shared GetCombos As GetListDelegate(Of S_Combo)

    ''' <summary>
    ''' The host copies its solid objects into the count and array passed.
    ''' </summary>
    Public Shared GetSolidObjects As GetListDelegate(Of S_SolidObject)

    ''' <summary>
    ''' The host copies its solid properties into the count and array passed.
    ''' </summary>
    Public Shared GetSolidProps As GetListDelegate(Of S_SolidProp)

    ''' <summary>
    ''' Arguments: the kind of item ("CoordSystem", "HingeProp"), the number of items, a name. The
    ''' host returns the 1-based index of the item of that kind with that name in SAPData, or 0
    ''' when there is none.
    ''' </summary>
    Public Shared GetIndex As Func(Of String, Integer, String, Integer)

    ''' <summary>
    ''' The host writes the index of the present coordinate system in SAPData.CoordSystem.
    ''' </summary>
    Public Shared GetPresentCoordSystem As GetValueDelegate(Of Integer)

    ''' <summary>
    ''' Arguments: a text and a translation key. The host returns the text in the user's language.
    ''' </summary>
    Public Shared GetTranslation As Func(Of String, String, String)

#End Region

#Region " Analysis "

    ''' <summary>
    ''' The host writes True when analysis results are available.
    ''' </summary>
    Public Shared GetSapResultsReady As GetValueDelegate(Of Boolean)

    ''' <summary>
    ''' The host writes True when the analysis (element) model exists.
    ''' </summary>
    Public Shared GetAnalysisModelReady As GetValueDelegate(Of Boolean)

    ''' <summary>
    ''' The host creates the analysis (element) model.
    ''' </summary>
    Public Shared DoCreateAnalysisModel As Action

    ''' <summary>
    ''' The host looks the name up among its analysis cases and combinations and returns True when
    ''' it is one. For a case it writes its index in SAPData.AnalysisCase and a comboFlag of 0; for
    ''' a combination, its index in SAPData.Combo and a comboFlag other than 0.
    ''' </summary>
    Public Shared GetCaseOrCombo As GetCaseOrComboDelegate

    ''' <summary>
    ''' Arguments: a case index, a value along the case's output axis (step, mode, time, frequency
    ''' or RMS). The host returns the number of the output step nearest to that value.
    ''' </summary>
    Public Shared ConvertCaseXToStepNumber As Func(Of Integer, Double, Integer)

    ''' <summary>
    ''' Arguments: a case index, an output step number. The host returns the value of that step
    ''' along the case's output axis (step, mode, time, frequency or RMS).
    ''' </summary>
    Public Shared ConvertCaseStepNumberToX As Func(Of Integer, Integer, Double)

    ''' <summary>
    ''' Arguments: a staged construction case name, a step number. The host returns the label of
    ''' that step.
    ''' </summary>
    Public Shared GetStagedConstructionStepLabel As Func(Of String, Integer, String)

#End Region

#Region " Display "

    ''' <summary>
    ''' The host returns True when the current window shows a deformed shape.
    ''' </summary>
    Public Shared IsCurrentDisplayDeformedShape As Func(Of Boolean)

    ''' <summary>
    ''' The host draws the deformed shape of the case or combination in the current window.
    ''' </summary>
    Public Shared DisplayDeformedShape As DisplayDeformedShapeDelegate

    ''' <summary>
    ''' The host writes the deformed shape settings of the current window (the arguments of
    ''' DisplayDeformedShape).
    ''' </summary>
    Public Shared GetCurrentDisplayDeformedShape As GetCurrentDisplayDeformedShapeDelegate

    ''' <summary>
    ''' The host writes the scale factor the current window's deformed shape is drawn with, and
    ''' returns True when it has one.
    ''' </summary>
    Public Shared GetCurrentDisplayDeformedShapeScaleFactor As GetScaleFactorDelegate

    ''' <summary>
    ''' The host returns True when the current window shows joint reactions.
    ''' </summary>
    Public Shared IsCurrentDisplayJointReactions As Func(Of Boolean)

    ''' <summary>
    ''' The host shows the joint reactions of the case or combination in the current window.
    ''' </summary>
    Public Shared DisplayJointReactions As DisplayJointReactionsDelegate

    ''' <summary>
    ''' The host writes the joint reaction settings of the current window (the arguments of
    ''' DisplayJointReactions).
    ''' </summary>
    Public Shared GetCurrentDisplayJointReactions As GetCurrentDisplayJointReactionsDelegate

    ''' <summary>
    ''' The host returns True when the current window shows solid stresses.
    ''' </summary>
    Public Shared IsCurrentDisplaySolidStresses As Func(Of Boolean)

    ''' <summary>
    ''' The host draws the solid stresses of the case or combination in the current window.
    ''' </summary>
    Public Shared DisplaySolidStresses As DisplaySolidStressesDelegate

    ''' <summary>
    ''' The host writes the solid stress settings of the current window (the arguments of
    ''' DisplaySolidStresses).
    ''' </summary>
    Public Shared GetCurrentDisplaySolidStresses As GetCurrentDisplaySolidStressesDelegate

    ''' <summary>
    ''' The host lets the user pick the groups over which solid stresses are averaged.
    ''' </summary>
    Public Shared SelectGroupNames As Action

#End Region

#Region " Window Settings "

    ''' <summary>
    ''' Arguments: a plane, the coordinate of the plane along its normal, True for the front face.
    ''' The host shows the current window as that 2D view.
    ''' </summary>
    Public Shared Set2DView As Action(Of Set2DViewViewModel.ePlane, Double, Boolean)

    ''' <summary>
    ''' The host writes the 2D view of the current window (the arguments of Set2DView).
    ''' </summary>
    Public Shared GetCurrentWindow2DViewSettings As GetCurrentWindow2DViewSettingsDelegate

    ''' <summary>
    ''' The host sets the drawing limits of the current window, or of all windows.
    ''' </summary>
    Public Shared SetLimits As SetLimitsDelegate

    ''' <summary>
    ''' The host writes the drawing limits of the current window.
    ''' </summary>
    Public Shared GetCurrentWindowLimitsSettings As GetCurrentWindowLimitsSettingsDelegate

    ''' <summary>
    ''' The host writes, for each axis, True when the current window's limits cover the whole
    ''' structure.
    ''' </summary>
    Public Shared GetLimitsXAllYAllZAll As GetLimitsXAllYAllZAllDelegate

    ''' <summary>
    ''' The host writes the extent of the structure in the present coordinate system.
    ''' </summary>
    Public Shared GetStructureLimits As GetStructureLimitsDelegate

#End Region

#Region " Assign "

    ''' <summary>
    ''' The host assigns the end offsets to the selected cables. csys -1 is the local system,
    ''' otherwise an index in SAPData.CoordSystem.
    ''' </summary>
    Public Shared AssignCableInsertionPoint As AssignCableInsertionPointDelegate

    ''' <summary>
    ''' Arguments: a mass per length, how to apply it. The host adds, replaces or deletes the mass
    ''' of the selected cables.
    ''' </summary>
    Public Shared AssignCableMass As Action(Of Double, eApplyOption)

    ''' <summary>
    ''' Arguments: auto subdivide, the relative length, do not drop load. The host sets these
    ''' hinge overwrites on the selected frames.
    ''' </summary>
    Public Shared AssignFrameHingeOverwrites As Action(Of Boolean, Double, Boolean)

    ''' <summary>
    ''' The host adds, replaces or deletes the hinges of the selected frames with those given.
    ''' </summary>
    Public Shared AssignFrameHingeProperties As Action(Of S_FrameHingeAssign, eApplyOption)

    ''' <summary>
    ''' When exactly one frame object is selected and it has hinges, the host writes True and its
    ''' hinge assignment; otherwise it writes False.
    ''' </summary>
    Public Shared FrameHingeAssignmentForForm As FrameHingeAssignmentForFormDelegate

    ''' <summary>
    ''' The host writes its default hinge.
    ''' </summary>
    Public Shared GetDefaultHinge As GetValueDelegate(Of S_Hinge)

    ''' <summary>
    ''' The host shows its auto hinge form for the hinge and writes back the hinge the user left
    ''' there. The dialog keeps the hinge only when haveChangedData comes back False.
    ''' </summary>
    Public Shared ShowHingeDefAssignAutoForm As ShowHingeDefAssignAutoFormDelegate

    ''' <summary>
    ''' Argument: an auto hinge type (1 FEMA356, 2 Caltrans). The host returns its name.
    ''' </summary>
    Public Shared GetAutoHingeTypeString As Func(Of Integer, String)

    ''' <summary>
    ''' Argument: a FEMA356 table number. The host returns its name.
    ''' </summary>
    Public Shared GetAutoHingeFEMA356TableString As Func(Of Integer, String)

    ''' <summary>
    ''' Argument: an index in SAPData.HingeProp. The host returns the degrees of freedom of that
    ''' hinge property.
    ''' </summary>
    Public Shared GetHingeTypeString As Func(Of Integer, String)

    ''' <summary>
    ''' The host writes the total number of hinges on the selected frames.
    ''' </summary>
    Public Shared GetNumberHingesOnAllSelectedFrameObjects As GetValueDelegate(Of Integer)

#End Region

End Class
