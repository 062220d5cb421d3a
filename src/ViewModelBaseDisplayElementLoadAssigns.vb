' Adds a readiness check to the load-pattern display base, run before an element-model display
' option is shown: the option either needs analysis results, or it offers to build the element
' model.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.Core.UI

Public MustInherit Class ViewModelBaseDisplayElementLoadAssigns
    Inherits ViewModelBaseDisplayObjectLoadAssigns


    Public Sub New()
        ' Passing None lets the base constructor substitute DefaultViewAction.
        MyBase.New(eViewAction.None)
    End Sub

    Public Sub New(ByVal viewAction As eViewAction)
        MyBase.New(viewAction)
    End Sub

    Protected Function OKToDisplayElementModelItem(Optional ByVal requiresGoModel As Boolean = False) As Boolean

        If requiresGoModel Then
            Dim analysisResultsReady As Boolean = False
            ' The callback reports readiness through the ByRef argument, which starts False.
            CallBackDefinitions.GetSapResultsReady(analysisResultsReady)
            If analysisResultsReady Then
                Return True
            End If
            ' Missing results cannot be produced here, so the user is only warned and the method
            ' falls through to return False.
            cPgmMsgBox.Display(Me.GetTranslation("Analysis results not currently available.  The selected display option requires that the analysis has been run.  Please run the analysis and try the display option again."), MsgBoxStyle.Exclamation, "", False)
        Else
            Dim modelAnalysisReady As Boolean = False
            CallBackDefinitions.GetAnalysisModelReady(modelAnalysisReady)
            If modelAnalysisReady Then
                Return True
            End If
            If cPgmMsgBox.Display(Me.GetTranslation("Element (analysis) model is not currently available.  Do you want to create it so that the element model load display item can be shown?"), MsgBoxStyle.YesNo, "", False) = MsgBoxResult.Yes Then
                ' Returns True right after requesting the model, without querying readiness again.
                CallBackDefinitions.DoCreateAnalysisModel()
                Return True
            End If
        End If

        Return False

    End Function

#Region " Translation "


    Public Overrides ReadOnly Property TranslationKey As String
        Get
            Return "ViewModelBaseDisplayElementLoadAssigns"
        End Get
    End Property

#End Region

End Class
