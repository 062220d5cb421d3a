''' <summary>
''' Maps window identifiers to newly built view objects, and supplies translated text for labels
''' that all derived view models share. GetView is the single dispatch point. It asks the inherited
''' lookup either before or after its own long comparison chain, depending on the sign of the
''' identifier's Value, so the base class can supply views this class does not list. The text
''' properties go through two GetTranslation overloads that pass a phrase and a section key to
''' CallBackDefinitions.GetTranslation. The section is either the overridable TranslationKey or the
''' fixed key from txtViewModelBase.
''' </summary>
Public MustInherit Class ViewModelBase
    Inherits ZENLELIX.Core.UI.ViewModelBase

#Region "Colors"

    Private Shared _GroupBoxForegroundColor As Windows.Media.Color
    Private Shared _GroupBoxForegroundColorIsSet As Boolean = False

#End Region

#Region "Get View"

    ''' <summary>
    ''' Returns a new view for windowEnum, or Nothing when neither this class nor the inherited
    ''' lookup recognises it. Every branch calls New, so each call yields a separate instance.
    ''' Nothing is cached here, so a caller that wants to reuse a view must keep the reference
    ''' itself. The chain compares with Equals from top to bottom, and the first matching branch is
    ''' the only one that runs.
    ''' </summary>
    Public Overrides Function GetView(windowEnum As ZENLELIX.Core.UI.ClassEnum) As ZENLELIX.Core.UI.ViewBase
        ' Stays Nothing unless one of the branches below or an inherited lookup fills it; the
        ' final Return hands that Nothing straight to the caller.
        Dim viewBase As ZENLELIX.Core.UI.ViewBase = Nothing
        ' Records that the inherited GetView has already been asked, so the fallback at the end
        ' does not ask it again for the same identifier.
        Dim viewBaseAlreadySeeked As Boolean = False

        ' Negative identifiers are tried against the inherited lookup first; zero and positive
        ' ones are tried against it last. For example, Value = -3 asks the base once here. If the
        ' base returns a view, that view wins; otherwise the chain runs, and because the flag is
        ' set the base is not asked again. Value = 5 skips this block, runs the chain, and asks
        ' the base once at the end only if no branch matched.
        If windowEnum.Value < 0 Then
            'don't recheck a negative view value
            viewBaseAlreadySeeked = True

            ' A result from the base here takes precedence over every branch below, even a branch
            ' whose comparison would also match.
            viewBase = MyBase.GetView(windowEnum)

            ' A Nothing from the base is not final: control falls through into the chain, so a
            ' negative identifier can still be served by this class.
            If viewBase IsNot Nothing Then
                Return viewBase
            End If
        End If

        ' Each comparison below pairs one ViewEnum member with one view type. To add a window, add
        ' a pair, and check that no earlier branch already matches that member, because only the
        ' first match is used.
        If windowEnum.Equals(ViewEnum.SolidProperties) Then
            viewBase = New SolidPropertiesView
        ElseIf windowEnum.Equals(ViewEnum.SolidPropertyData) Then
            viewBase = New SolidPropertyDataView
        ElseIf windowEnum.Equals(ViewEnum.SolidPropertiesTabular) Then
            viewBase = New SolidPropertiesTabularView

        ElseIf windowEnum.Equals(ViewEnum.AssignJointRestraints) Then
            ' From here the property assignment windows are grouped by object kind: joints, then
            ' frames, cables, tendons, areas, solids and links.
            viewBase = New AssignJointRestraintsView
        ElseIf windowEnum.Equals(ViewEnum.AssignJointConstraints) Then
            viewBase = New AssignJointConstraintsView
        ElseIf windowEnum.Equals(ViewEnum.AssignJointSprings) Then
            viewBase = New AssignJointSpringsView
        ElseIf windowEnum.Equals(ViewEnum.AssignJointSpringsCoupled) Then
            viewBase = New AssignJointSpringsCoupledView
        ElseIf windowEnum.Equals(ViewEnum.AssignJointMasses) Then
            viewBase = New AssignJointMassesView
        ElseIf windowEnum.Equals(ViewEnum.AssignJointLocalAxes) Then
            viewBase = New AssignJointLocalAxesView
        ElseIf windowEnum.Equals(ViewEnum.AssignJointPanelZones) Then
            viewBase = New AssignJointPanelZonesView
        ElseIf windowEnum.Equals(ViewEnum.AssignJointMergeNumbers) Then
            viewBase = New AssignJointMergeNumbersView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameSections) Then
            viewBase = New AssignFrameSectionsView
        ElseIf windowEnum.Equals(ViewEnum.AssignFramePropertyModifiers) Then
            viewBase = New AssignFramePropertyModifiersView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameMaterialOverwrites) Then
            viewBase = New AssignFrameMaterialOverwritesView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameReleasesPartialFixity) Then
            viewBase = New AssignFrameReleasesPartialFixityView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameLocalAxes) Then
            viewBase = New AssignFrameLocalAxesView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameReverseConnectivity) Then
            viewBase = New AssignFrameReverseConnectivityView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameEndLengthOffsets) Then
            viewBase = New AssignFrameEndLengthOffsetsView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameInsertionPoint) Then
            viewBase = New AssignFrameInsertionPointView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameEndSkews) Then
            viewBase = New AssignFrameEndSkewsView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameOutputStations) Then
            viewBase = New AssignFrameOutputStationsView
        ElseIf windowEnum.Equals(ViewEnum.AssignFramePDeltaForce) Then
            viewBase = New AssignFramePDeltaForceView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameTensionCompressionLimits) Then
            viewBase = New AssignFrameTensionCompressionLimitsView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameHinges) Then
            viewBase = New AssignFrameHingesView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameHingeOverwrites) Then
            viewBase = New AssignFrameHingeOverwritesView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameSprings) Then
            viewBase = New AssignFrameSpringsView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameMass) Then
            viewBase = New AssignFrameMassView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameMaterialTemperatures) Then
            ' The enum member is plural but the view type is singular (MaterialTemperatureView).
            ' The cable, tendon, area and solid temperature branches follow the same pattern, so
            ' searching for the enum name will not find the view class.
            viewBase = New AssignFrameMaterialTemperatureView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameAutomaticFrameMesh) Then
            viewBase = New AssignFrameAutomaticFrameMeshView
        ElseIf windowEnum.Equals(ViewEnum.AssignFrameLoadTransferOptions) Then
            viewBase = New AssignFrameLoadTransferOptionsView

        ElseIf windowEnum.Equals(ViewEnum.AssignCableProperties) Then
            viewBase = New AssignCablePropertiesView
        ElseIf windowEnum.Equals(ViewEnum.AssignCablePropertyModifiers) Then
            viewBase = New AssignCablePropertyModifiersView
        ElseIf windowEnum.Equals(ViewEnum.AssignCableMaterialOverwrites) Then
            viewBase = New AssignCableMaterialOverwritesView
        ElseIf windowEnum.Equals(ViewEnum.AssignCableReverseConnectivity) Then
            viewBase = New AssignCableReverseConnectivityView
        ElseIf windowEnum.Equals(ViewEnum.AssignCableInsertionPoint) Then
            viewBase = New AssignCableInsertionPointView
        ElseIf windowEnum.Equals(ViewEnum.AssignCableOutputStations) Then
            viewBase = New AssignCableOutputStationsView
        ElseIf windowEnum.Equals(ViewEnum.AssignCableMass) Then
            viewBase = New AssignCableMassView
        ElseIf windowEnum.Equals(ViewEnum.AssignCableMaterialTemperatures) Then
            viewBase = New AssignCableMaterialTemperatureView

        ElseIf windowEnum.Equals(ViewEnum.AssignTendonProperties) Then
            viewBase = New AssignTendonPropertiesView
        ElseIf windowEnum.Equals(ViewEnum.AssignTendonLocalAxes) Then
            viewBase = New AssignTendonLocalAxesView
        ElseIf windowEnum.Equals(ViewEnum.AssignTendonTensionCompressionLimits) Then
            viewBase = New AssignTendonTensionCompressionLimitsView
        ElseIf windowEnum.Equals(ViewEnum.AssignTendonMaterialTemperatures) Then
            viewBase = New AssignTendonMaterialTemperatureView

        ElseIf windowEnum.Equals(ViewEnum.AssignAreaSections) Then
            viewBase = New AssignAreaSectionsView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaStiffnessModifiers) Then
            viewBase = New AssignAreaStiffnessModifiersView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaMaterialOverwrites) Then
            viewBase = New AssignAreaMaterialOverwritesView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaThicknessOverwrites) Then
            viewBase = New AssignAreaThicknessOverwritesView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaLocalAxes) Then
            viewBase = New AssignAreaLocalAxesView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaReverseLocal3) Then
            viewBase = New AssignAreaReverseLocal3View
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaSprings) Then
            viewBase = New AssignAreaSpringsView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaMass) Then
            viewBase = New AssignAreaMassView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaMaterialTemperatures) Then
            viewBase = New AssignAreaMaterialTemperatureView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaAutoMesh) Then
            ' AssignAreaAutoMesh maps to a view spelled AssignAreaAutomaticAreaMeshView, while the
            ' solid branch keeps the short AutoMesh spelling in its view name.
            viewBase = New AssignAreaAutomaticAreaMeshView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaEdgeConstraints) Then
            viewBase = New AssignAreaEdgeContraintsView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaThicknessOverwritesByPointsTabular) Then
            ' Tabular entry by points has its own view types, separate from the form-based
            ' AssignAreaThicknessOverwritesView above.
            viewBase = New AssignAreaThicknessOverwritesByPointsTabularView
        ElseIf windowEnum.Equals(ViewEnum.AssignAreaJointOffsetOverwritesByPointsTabular) Then
            viewBase = New AssignAreaJointOffsetOverwritesByPointsTabularView

        ElseIf windowEnum.Equals(ViewEnum.AssignSolidProperties) Then
            viewBase = New AssignSolidPropertiesView
        ElseIf windowEnum.Equals(ViewEnum.AssignSolidLocalAxes) Then
            viewBase = New AssignSolidLocalAxesView
        ElseIf windowEnum.Equals(ViewEnum.AssignSolidSprings) Then
            viewBase = New AssignSolidSpringsView
        ElseIf windowEnum.Equals(ViewEnum.AssignSolidMaterialTemperatures) Then
            viewBase = New AssignSolidMaterialTemperatureView
        ElseIf windowEnum.Equals(ViewEnum.AssignSolidSwitchFaces) Then
            viewBase = New AssignSolidSwitchFacesView
        ElseIf windowEnum.Equals(ViewEnum.AssignSolidAutoMesh) Then
            viewBase = New AssignSolidAutoMeshView
        ElseIf windowEnum.Equals(ViewEnum.AssignSolidEdgeConstraints) Then
            viewBase = New AssignSolidEdgeContraintsView

        ElseIf windowEnum.Equals(ViewEnum.AssignLinkProperties) Then
            viewBase = New AssignLinkPropertiesView
        ElseIf windowEnum.Equals(ViewEnum.AssignLinkFDProperties) Then
            viewBase = New AssignLinkFDPropertiesView
        ElseIf windowEnum.Equals(ViewEnum.AssignLinkPropertyModifiers) Then
            viewBase = New AssignLinkPropertyModifiersView
        ElseIf windowEnum.Equals(ViewEnum.AssignLinkLocalAxes) Then
            viewBase = New AssignLinkLocalAxesView

        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsJointForces) Then
            ' Load assignment windows start here and repeat the joint, frame, cable, tendon, area,
            ' solid and link order used for the property assignments.
            viewBase = New AssignLoadsJointForcesView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsJointGroundDisplacements) Then
            viewBase = New AssignLoadsJointGroundDisplacementsView

        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameGravity) Then
            viewBase = New AssignLoadsFrameGravityView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFramePoint) Then
            viewBase = New AssignLoadsFramePointView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameDistributed) Then
            viewBase = New AssignLoadsFrameDistributedView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameTemperature) Then
            viewBase = New AssignLoadsFrameTemperatureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameStrain) Then
            viewBase = New AssignLoadsFrameStrainView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameDeformation) Then
            viewBase = New AssignLoadsFrameDeformationView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameTargetForce) Then
            viewBase = New AssignLoadsFrameTargetForceView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameWaveOverwrites) Then
            viewBase = New AssignLoadsFrameWaveOverwritesView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameWindOverwrites) Then
            viewBase = New AssignLoadsFrameWindOverwritesView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsFrameFireproofing) Then
            viewBase = New AssignLoadsFrameFireproofingView

        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsCableGravity) Then
            viewBase = New AssignLoadsCableGravityView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsCableDistributed) Then
            viewBase = New AssignLoadsCableDistributedView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsCableTemperature) Then
            viewBase = New AssignLoadsCableTemperatureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsCableStrain) Then
            viewBase = New AssignLoadsCableStrainView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsCableDeformation) Then
            viewBase = New AssignLoadsCableDeformationView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsCableTargetForce) Then
            viewBase = New AssignLoadsCableTargetForceView

        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsTendonGravity) Then
            viewBase = New AssignLoadsTendonGravityView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsTendonStress) Then
            ' Tendons have a stress load view where cables have a distributed load view, so the
            ' two groups are not one-for-one.
            viewBase = New AssignLoadsTendonStressView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsTendonTemperature) Then
            viewBase = New AssignLoadsTendonTemperatureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsTendonStrain) Then
            viewBase = New AssignLoadsTendonStrainView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsTendonDeformation) Then
            viewBase = New AssignLoadsTendonDeformationView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsTendonTargetForce) Then
            viewBase = New AssignLoadsTendonTargetForceView

        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaGravity) Then
            viewBase = New AssignLoadsAreaGravityView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaUniform) Then
            viewBase = New AssignLoadsAreaUniformView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaUniformToFrames) Then
            viewBase = New AssignLoadsAreaUniformToFramesView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaSurfacePressure) Then
            viewBase = New AssignLoadsAreaSurfacePressureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaPorePressure) Then
            viewBase = New AssignLoadsAreaPorePressureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaTemperature) Then
            viewBase = New AssignLoadsAreaTemperatureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaStrain) Then
            viewBase = New AssignLoadsAreaStrainView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaRotate) Then
            viewBase = New AssignLoadsAreaRotateView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsAreaWindCoefficients) Then
            viewBase = New AssignLoadsAreaWindCoefficientsView

        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsSolidGravity) Then
            viewBase = New AssignLoadsSolidGravityView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsSolidSurfacePressure) Then
            viewBase = New AssignLoadsSolidSurfacePressureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsSolidPorePressure) Then
            viewBase = New AssignLoadsSolidPorePressureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsSolidTemperature) Then
            viewBase = New AssignLoadsSolidTemperatureView
        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsSolidStrain) Then
            viewBase = New AssignLoadsSolidStrainView

        ElseIf windowEnum.Equals(ViewEnum.AssignLoadsLinkGravity) Then
            viewBase = New AssignLoadsLinkGravityView

        ElseIf windowEnum.Equals(ViewEnum.AssignJointPattern) Then
            ' Assignments that are not tied to one object kind: joint patterns, groups and
            ' advanced local axes.
            viewBase = New AssignJointPatternView
        ElseIf windowEnum.Equals(ViewEnum.AssignGroup) Then
            viewBase = New AssignGroupView
        ElseIf windowEnum.Equals(ViewEnum.AssignAdvancedLocalAxes) Then
            viewBase = New AssignAdvancedLocalAxesView

        ElseIf windowEnum.Equals(ViewEnum.SelectPropertyMaterial) Then
            ' The eight property-selection identifiers, plus the joint-constraint and group
            ' selections further down, all build the same SelectPropertyView type. The identifier
            ' is not passed to the constructor here, so this method does not tell the new instance
            ' which of the ten was requested.
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectPropertyFrame) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectPropertyCable) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectPropertyTendon) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectPropertyArea) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectPropertySolid) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectPropertyLink) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectPropertyFDLink) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectAssignmentJointSupport) Then
            ' Joint supports are the exception in this block and get their own selection view
            ' instead of SelectPropertyView.
            viewBase = New SelectAssignmentJointSupportView
        ElseIf windowEnum.Equals(ViewEnum.SelectAssignmentJointConstraint) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectLineParallelToCoordinateAxes) Then
            ' The enum speaks of a single line parallel to coordinate axes, but the view is named
            ' SelectLinesParallelToView.
            viewBase = New SelectLinesParallelToView
        ElseIf windowEnum.Equals(ViewEnum.SelectAssignmentGroup) Then
            viewBase = New SelectPropertyView
        ElseIf windowEnum.Equals(ViewEnum.SelectLabels) Then
            viewBase = New SelectLabelsView
        ElseIf windowEnum.Equals(ViewEnum.SelectCoordinateRange) Then
            viewBase = New SelectCoordinateRangeView
        ElseIf windowEnum.Equals(ViewEnum.DisplayDeformedShape) Then
            ' This results display sits at the end of the selection block. Its position only
            ' matters if an earlier compared member were equal to it.
            viewBase = New DisplayDeformedShapeView

        ElseIf windowEnum.Equals(ViewEnum.DisplayJointReactions) Then
            ' Result display windows: joint reactions and soil pressure first, then forces and
            ' stresses for each element family.
            viewBase = New DisplayJointReactionsView
        ElseIf windowEnum.Equals(ViewEnum.DisplaySoilPressure) Then
            viewBase = New DisplaySoilPressureView

        ElseIf windowEnum.Equals(ViewEnum.DisplayFrameForcesStresses) Then
            viewBase = New DisplayFrameForcesStressesView
        ElseIf windowEnum.Equals(ViewEnum.DisplayShellStresses) Then
            viewBase = New DisplayShellStressesView
        ElseIf windowEnum.Equals(ViewEnum.DisplayPlaneStresses) Then
            viewBase = New DisplayPlaneStressesView
        ElseIf windowEnum.Equals(ViewEnum.DisplayAsolidStresses) Then
            viewBase = New DisplayAsolidStressesView
        ElseIf windowEnum.Equals(ViewEnum.DisplaySolidStresses) Then
            viewBase = New DisplaySolidStressesView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLinkForces) Then
            viewBase = New DisplayLinkForcesView
        ElseIf windowEnum.Equals(ViewEnum.DisplayVirtualWork) Then
            viewBase = New DisplayVirtualWorkView

        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsJointObjects) Then
            ' Miscellaneous assignment displays come in two parallel sets of seven. One set is
            ' keyed to objects and one to elements, and each covers joint, frame, cable, tendon,
            ' area, solid and link.
            viewBase = New DisplayMiscAssignsJointObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsFrameObjects) Then
            viewBase = New DisplayMiscAssignsFrameObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsCableObjects) Then
            viewBase = New DisplayMiscAssignsCableObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsTendonObjects) Then
            viewBase = New DisplayMiscAssignsTendonObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsAreaObjects) Then
            viewBase = New DisplayMiscAssignsAreaObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsSolidObjects) Then
            viewBase = New DisplayMiscAssignsSolidObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsLinkObjects) Then
            viewBase = New DisplayMiscAssignsLinkObjectsView

        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsJointElements) Then
            viewBase = New DisplayMiscAssignsJointElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsFrameElements) Then
            viewBase = New DisplayMiscAssignsFrameElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsCableElements) Then
            viewBase = New DisplayMiscAssignsCableElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsTendonElements) Then
            viewBase = New DisplayMiscAssignsTendonElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsAreaElements) Then
            viewBase = New DisplayMiscAssignsAreaElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsSolidElements) Then
            viewBase = New DisplayMiscAssignsSolidElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayMiscAssignsLinkElements) Then
            viewBase = New DisplayMiscAssignsLinkElementsView

        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadPatternObjectAssigns) Then
            ' A single view for load-pattern assignments on objects; this chain has no matching
            ' element version.
            viewBase = New DisplayLoadPatternObjectAssignsView

        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsJointObjects) Then
            ' Load assignment displays follow the same object and element split, again with seven
            ' identifiers in each set.
            viewBase = New DisplayLoadAssignsJointObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsFrameObjects) Then
            viewBase = New DisplayLoadAssignsFrameObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsCableObjects) Then
            viewBase = New DisplayLoadAssignsCableObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsTendonObjects) Then
            viewBase = New DisplayLoadAssignsTendonObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsAreaObjects) Then
            viewBase = New DisplayLoadAssignsAreaObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsSolidObjects) Then
            viewBase = New DisplayLoadAssignsSolidObjectsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsLinkObjects) Then
            viewBase = New DisplayLoadAssignsLinkObjectsView

        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsJointElements) Then
            viewBase = New DisplayLoadAssignsJointElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsFrameElements) Then
            viewBase = New DisplayLoadAssignsFrameElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsCableElements) Then
            viewBase = New DisplayLoadAssignsCableElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsTendonElements) Then
            viewBase = New DisplayLoadAssignsTendonElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsAreaElements) Then
            viewBase = New DisplayLoadAssignsAreaElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsSolidElements) Then
            viewBase = New DisplayLoadAssignsSolidElementsView
        ElseIf windowEnum.Equals(ViewEnum.DisplayLoadAssignsLinkElements) Then
            viewBase = New DisplayLoadAssignsLinkElementsView

        ElseIf windowEnum.Equals(ViewEnum.DisplayOptions) Then
            viewBase = New DisplayOptionsView

        ElseIf windowEnum.Equals(ViewEnum.SetLimits) Then
            ' View-control windows for the drawing limits and for the 3D and 2D view settings.
            viewBase = New SetLimitsView
        ElseIf windowEnum.Equals(ViewEnum.Set3DView) Then
            viewBase = New Set3DViewView
        ElseIf windowEnum.Equals(ViewEnum.Set2DView) Then
            viewBase = New Set2DViewView

        ElseIf windowEnum.Equals(ViewEnum.LayoutLines) Then
            viewBase = New LayoutLinesView
        ElseIf windowEnum.Equals(ViewEnum.LayoutLineFromGenRefLine) Then

        ElseIf windowEnum.Equals(ViewEnum.LayoutLineData) Then
            viewBase = New LayoutLineDataView
        ElseIf windowEnum.Equals(ViewEnum.LayoutLineModifyStations) Then
            ' LayoutLineModifyStations opens a view named LayoutLineShiftView, so the enum name
            ' and the view name do not match here.
            viewBase = New LayoutLineShiftView
        ElseIf windowEnum.Equals(ViewEnum.LayoutLineHorizontalData) Then
            viewBase = New LayoutLineHorizontalLayoutDataView
        ElseIf windowEnum.Equals(ViewEnum.LayoutLineHorizontalQuickStart) Then
            ' The horizontal and vertical quick-start and data views put the words of their names
            ' in different orders, which matters when searching for them.
            viewBase = New HorizontalLayoutLineQuickStartView
        ElseIf windowEnum.Equals(ViewEnum.LayoutLineVerticalData) Then
            viewBase = New VerticalLayoutDataView
        ElseIf windowEnum.Equals(ViewEnum.LayoutLineVerticalQuickStart) Then
            viewBase = New VerticalLayoutQuickStartView
        ElseIf windowEnum.Equals(ViewEnum.LayoutPreferences) Then
            viewBase = New LayoutPreferencesView

        End If

        ' Fallback for identifiers the chain did not match. For negative identifiers the base
        ' lookup already ran and returned Nothing, so the flag prevents a second call, and an
        ' unmatched negative identifier ends with Nothing. For zero or positive identifiers this
        ' is the only time the base is asked.
        If viewBase Is Nothing AndAlso viewBaseAlreadySeeked = False Then
            viewBase = MyBase.GetView(windowEnum)
        End If

        ' Can be Nothing, so callers need a null check before they use or show the result.
        Return viewBase
    End Function

#End Region

    ''' <summary>
    ''' Looks up text in the section named by TranslationKey. Because that property is Overridable,
    ''' the same call looks in a derived class's own section when that class overrides it.
    ''' </summary>
    Friend Function GetTranslation(textToTranslate As String) As String
        Return Me.GetTranslation(textToTranslate, Me.TranslationKey)
    End Function
    ''' <summary>
    ''' The two-argument overload: the one-argument form and every shared label below end up here,
    ''' and both the phrase and the section key are passed unchanged to
    ''' CallBackDefinitions.GetTranslation.
    ''' </summary>
    Friend Function GetTranslation(textToTranslate As String, translationKey As String) As String
        Return CallBackDefinitions.GetTranslation(textToTranslate, translationKey)
    End Function

    ''' <summary>
    ''' The default section is "Common". A derived class can override this so that the one-argument
    ''' GetTranslation searches its own section; the shared labels below are not affected, because
    ''' they pass their section explicitly.
    ''' </summary>
    Public Overridable ReadOnly Property TranslationKey As String
        Get
            Return "Common"
        End Get
    End Property

    ''' <summary>
    ''' Returns the translated notice only while the inherited ModelIsLocked flag is true, and
    ''' Nothing otherwise rather than an empty string. The value is recomputed on every read, so a
    ''' bound control sees a new value only when a change for this property is announced.
    ''' </summary>
    Public ReadOnly Property ItemIsDisableBecauseModelIsLockedText As String
        Get
            If MyBase.ModelIsLocked Then
                ' Uses the fixed ViewModelBase section instead of TranslationKey, so a derived
                ' class that overrides TranslationKey still gets this shared entry.
                Return GetTranslation("This item is disabled because the model is locked", txtViewModelBase)
            Else
                Return Nothing
            End If
        End Get
    End Property


#Region "Common Translation"


    ''' <summary>
    ''' Section key for the shared labels below. It is returned as a plain literal and is never
    ''' translated itself, because it names where the translations are stored.
    ''' </summary>
    Public ReadOnly Property txtViewModelBase As String
        Get
            Return "ViewModelBase"
        End Get
    End Property

    ''' <summary>
    ''' Unlike the properties around it, this literal is returned without a GetTranslation call, so
    ''' it is the same text whatever translation source is active.
    ''' </summary>
    Public ReadOnly Property CommonBridgeText As String
        Get
            Return "Common Bridge Text"
        End Get
    End Property

#Region "Common Commons"

    ''' <summary>
    ''' Each shared label below calls GetTranslation with the fixed ViewModelBase section on every
    ''' read, and none of them caches the result. Whatever CallBackDefinitions.GetTranslation
    ''' returns at the moment of the read is what the caller gets.
    ''' </summary>
    Public ReadOnly Property txtResetFormtoDefaultValues As String
        Get
            Return GetTranslation("Reset Form to Default Values", txtViewModelBase)
        End Get
    End Property
    Public ReadOnly Property txtOK As String
        Get
            Return GetTranslation("OK", txtViewModelBase)
        End Get
    End Property
    Public ReadOnly Property txtCancel As String
        Get
            Return GetTranslation("Cancel", txtViewModelBase)
        End Get
    End Property
    Public ReadOnly Property txtClose As String
        Get
            Return GetTranslation("Close", txtViewModelBase)
        End Get
    End Property
    Public ReadOnly Property txtApply As String
        Get
            Return GetTranslation("Apply", txtViewModelBase)
        End Get
    End Property
    ''' <summary>
    ''' The translated word for an empty choice. It is only a display label, and nothing here
    ''' compares a selection against it.
    ''' </summary>
    Public ReadOnly Property txtNone As String
        Get
            Return GetTranslation("None", txtViewModelBase)
        End Get
    End Property
    Public ReadOnly Property txtOptions As String
        Get
            Return GetTranslation("Options", txtViewModelBase)
        End Get
    End Property
    ''' <summary>
    ''' Select and Deselect are looked up as separate entries, so each needs its own translation in
    ''' the ViewModelBase section.
    ''' </summary>
    Public ReadOnly Property txtSelect As String
        Get
            Return GetTranslation("Select", txtViewModelBase)
        End Get
    End Property
    Public ReadOnly Property txtDeselect As String
        Get
            Return GetTranslation("Deselect", txtViewModelBase)
        End Get
    End Property

#End Region

#End Region

End Class
