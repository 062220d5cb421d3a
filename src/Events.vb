''' <summary>
''' Changes in the host program that open dialogs follow. The host raises them through the Raise
''' subs, since a Shared event can only be raised from inside its class.
''' </summary>
Public Class Events

#Region " Events "

    ''' <summary>
    ''' The selection of objects changed.
    ''' </summary>
    Public Shared Event SelectionChanged()

    ''' <summary>
    ''' Coordinate systems were added, changed or deleted.
    ''' </summary>
    Public Shared Event CoordSystemsChanged()

    ''' <summary>
    ''' Hinge properties were added, changed or deleted.
    ''' </summary>
    Public Shared Event HingePropertiesChanged()

    ''' <summary>
    ''' Area or solid section properties were added, changed or deleted.
    ''' </summary>
    Public Shared Event AreaSectionsChanged()

    ''' <summary>
    ''' Analysis cases were added, changed or deleted, or their results changed.
    ''' </summary>
    Public Shared Event AnalysisCasesChanged()

    ''' <summary>
    ''' Load combinations were added, changed or deleted, or their results changed.
    ''' </summary>
    Public Shared Event CombosChanged()

    ''' <summary>
    ''' The model was unlocked. Open display dialogs close on it.
    ''' </summary>
    Public Shared Event ModelUnlocked()

    ''' <summary>
    ''' The present window, or what it displays, changed.
    ''' </summary>
    Public Shared Event PWChanged()

#End Region

#Region " Raise "

    Public Shared Sub RaiseSelectionChanged()
        RaiseEvent SelectionChanged()
    End Sub

    Public Shared Sub RaiseCoordSystemsChanged()
        RaiseEvent CoordSystemsChanged()
    End Sub

    Public Shared Sub RaiseHingePropertiesChanged()
        RaiseEvent HingePropertiesChanged()
    End Sub

    Public Shared Sub RaiseAreaSectionsChanged()
        RaiseEvent AreaSectionsChanged()
    End Sub

    Public Shared Sub RaiseAnalysisCasesChanged()
        RaiseEvent AnalysisCasesChanged()
    End Sub

    Public Shared Sub RaiseCombosChanged()
        RaiseEvent CombosChanged()
    End Sub

    Public Shared Sub RaiseModelUnlocked()
        RaiseEvent ModelUnlocked()
    End Sub

    Public Shared Sub RaisePWChanged()
        RaiseEvent PWChanged()
    End Sub

#End Region

End Class
