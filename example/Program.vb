' Stands in for the host program: opens the dialog named on the command line over the host's small
' model (HostModel) with the host's callbacks (HostCallbacks).

''' <summary>
''' Runs one dialog, e.g. "Example AssignCableMass"; without a known name it prints the names.
''' </summary>
Public Module Program

    ''' <summary>
    ''' Each dialog's name, and what creates its view model and returns its view.
    ''' </summary>
    Private ReadOnly Dialogs As New Dictionary(Of String, Func(Of ViewBase)) From {
        {"AssignCableInsertionPoint", Function() New AssignCableInsertionPointViewModel().View},
        {"AssignCableMass", Function() New AssignCableMassViewModel().View},
        {"AssignFrameHingeOverwrites", Function() New AssignFrameHingeOverwritesViewModel().View},
        {"AssignFrameHinges", Function() New AssignFrameHingesViewModel().View},
        {"DisplayDeformedShape", Function() New DisplayDeformedShapeViewModel().View},
        {"DisplayJointReactions", Function() New DisplayJointReactionsViewModel().View},
        {"DisplaySolidStresses", Function() New DisplaySolidStressesViewModel().View},
        {"Set2DView", Function() New Set2DViewViewModel().View},
        {"SetLimits", Function() New SetLimitsViewModel().View},
        {"VerticalLayoutQuickStart", AddressOf QuickStartView}}

    <STAThread>
    Public Sub Main(ByVal args() As String)
        If args.Length = 0 OrElse Not Dialogs.ContainsKey(args(0)) Then
            Console.WriteLine("Usage: Example <dialog>, where <dialog> is one of:" & vbCrLf & "  " & String.Join(vbCrLf & "  ", Dialogs.Keys))
            Return
        End If
        SetCallBacks()
        FillSAPData()
        ' The dialogs run inside a WPF application, as they do in the host.
        Dim host As New Application()
        Dialogs(args(0)).Invoke().ShowDialog()
    End Sub

    ''' <summary>
    ''' This view model builds no view, so the host asks it for its view and joins the two.
    ''' </summary>
    Private Function QuickStartView() As ViewBase
        Dim viewModel As New VerticalLayoutQuickStartViewModel()
        Dim view As ViewBase = viewModel.GetView(ViewEnum.LayoutLineVerticalQuickStart)
        view.DataContext = viewModel
        Return view
    End Function

End Module
