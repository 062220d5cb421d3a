Imports ZENLELIX.Core.UI

''' <summary>
''' The enabled rules of the Assign dialogs' commands: they read the host's lock state, its
''' selection counts in SAPData and, for Fill Form, what the host reports of the selected frame.
''' These share the host's state, so they run one at a time.
''' </summary>
<Collection("Host state")>
Public Class AssignCommandTests
    Implements IDisposable

    Public Sub New()
        ViewModelBase.ModelIsUnlockedShared = True
        SAPData.NumberSelectedCableObjects = 0
        SAPData.NumberSelectedFrameObjects = 0
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ViewModelBase.ModelIsUnlockedShared = True
        CallBackDefinitions.FrameHingeAssignmentForForm = Nothing
    End Sub

    ''' <summary>
    ''' Enabled only with the model unlocked and at least one object of its kind selected.
    ''' </summary>
    Private Shared Sub AssertEnabledWhenUnlockedWithSelection(ByVal command As System.Windows.Input.ICommand, ByVal selectOne As Action)
        Assert.False(command.CanExecute(Nothing))
        selectOne()
        Assert.True(command.CanExecute(Nothing))
        ViewModelBase.ModelIsUnlockedShared = False
        Assert.False(command.CanExecute(Nothing))
    End Sub

    <Fact>
    Public Sub CableMassApplyNeedsUnlockedModelAndSelectedCables()
        AssertEnabledWhenUnlockedWithSelection(New AssignCableMassViewModel.AssignCommandDelegate(Sub() Return),
                                               Sub() SAPData.NumberSelectedCableObjects = 1)
    End Sub

    <Fact>
    Public Sub CableInsertionPointApplyNeedsUnlockedModelAndSelectedCables()
        Dim command = New AssignCableInsertionPointViewModel.AssignCommandDelegate(Sub() Return)
        SAPData.NumberSelectedFrameObjects = 3
        AssertEnabledWhenUnlockedWithSelection(command, Sub() SAPData.NumberSelectedCableObjects = 2)
    End Sub

    <Fact>
    Public Sub FrameHingeOverwritesApplyNeedsUnlockedModelAndSelectedFrames()
        Dim command = New AssignFrameHingeOverwritesViewModel.AssignCommandDelegate(Sub() Return)
        SAPData.NumberSelectedCableObjects = 3
        AssertEnabledWhenUnlockedWithSelection(command, Sub() SAPData.NumberSelectedFrameObjects = 1)
    End Sub

    <Fact>
    Public Sub FrameHingesApplyNeedsUnlockedModelAndSelectedFrames()
        AssertEnabledWhenUnlockedWithSelection(New AssignFrameHingesViewModel.AssignCommandDelegate(Sub() Return),
                                               Sub() SAPData.NumberSelectedFrameObjects = 1)
    End Sub

    <Fact>
    Public Sub FrameHingesFillFormFollowsWhatTheHostReports()
        Dim hingesExist As Boolean = False
        CallBackDefinitions.FrameHingeAssignmentForForm = Sub(ByRef exist As Boolean, ByRef assign As S_FrameHingeAssign) exist = hingesExist
        Dim command = New AssignFrameHingesViewModel.FillFormCommandDelegate(Sub() Return)
        Assert.False(command.CanExecute(Nothing))
        hingesExist = True
        Assert.True(command.CanExecute(Nothing))
    End Sub

End Class
