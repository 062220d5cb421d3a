' Stand-in of the host program's data: the model data object SAPData and the structure types that
' the dialogs in src/ read and pass to the callbacks, with only the members the dialogs use. The
' host program fills SAPData through the CallBackDefinitions callbacks.

Imports ZENLELIX.Core.UI
Imports ZENLELIX.ZENLELIXCommon

Namespace CSIMDIForm

    ''' <summary>
    ''' The host's data module. Its members resolve unqualified wherever the namespace CSIMDIForm is
    ''' imported.
    ''' </summary>
    Public Module SAP2000Form

#Region " Model Data "

        ''' <summary>
        ''' The model data the dialogs read. The callbacks receive its count and array fields ByRef
        ''' and fill them.
        ''' </summary>
        Public SAPData As New cSAPData

        ''' <summary>
        ''' Counts and arrays of the model. Every array is 1-based: entries 1 to the matching
        ''' Number field are used and entry 0 is not. They are fields, not properties, so that
        ''' they can be passed ByRef.
        ''' </summary>
        Public Class cSAPData
            Public NumberCoordSystems As Integer
            Public CoordSystem() As S_CoordSystem

            Public NumberPointObjects As Integer
            Public PointObjects() As S_PointObject

            Public NumberHingeProps As Integer
            Public HingeProp() As S_HingeProp

            Public NumberLoadPatterns As Integer
            Public LoadPattern() As S_LoadPattern

            Public NumberAnalysisCases As Integer
            Public AnalysisCase() As S_AnalysisCase

            Public NumberCombos As Integer
            Public Combo() As S_Combo

            Public NumberSolidObjects As Integer
            Public SolidObjects() As S_SolidObject

            Public NumberSolidProps As Integer
            Public SolidProp() As S_SolidProp

            ''' <summary>
            ''' Number of cable objects in the current selection.
            ''' </summary>
            Public NumberSelectedCableObjects As Integer

            ''' <summary>
            ''' Number of frame objects in the current selection.
            ''' </summary>
            Public NumberSelectedFrameObjects As Integer
        End Class

#End Region

#Region " Model Items "

        ''' <summary>
        ''' A coordinate system. CoordType 1 and 3 are Cartesian, 2 is cylindrical. T is its 1-based
        ''' 3x3 axis matrix and Ux, Uy, Uz its origin.
        ''' </summary>
        Public Structure S_CoordSystem
            Public csname As String
            Public alive As Boolean
            Public CoordType As Integer
            Public T(,) As Double
            Public Ux As Double
            Public Uy As Double
            Public Uz As Double
        End Structure

        ''' <summary>
        ''' A point object and its coordinates in the present coordinate system.
        ''' </summary>
        Public Structure S_PointObject
            Public alive As Boolean
            Public x As Double
            Public y As Double
            Public z As Double
        End Structure

        ''' <summary>
        ''' A hinge property. Generated properties are those the program made for auto hinges.
        ''' </summary>
        Public Structure S_HingeProp
            Public name As String
            Public alive As Boolean
            Public generated As Boolean
        End Structure

        ''' <summary>
        ''' A load pattern.
        ''' </summary>
        Public Structure S_LoadPattern
            Public Name As String
            Public alive As Boolean
        End Structure

        ''' <summary>
        ''' An analysis case. casetype is one of the numbers named by eCaseType; a casetype of 2
        ''' with an atype of 3 is staged construction. j1Step to j2Step is the range of output
        ''' steps (or modes) that has results.
        ''' </summary>
        Public Structure S_AnalysisCase
            Public name As String
            Public alive As Boolean
            Public resultsavailable As Boolean
            Public casetype As Integer
            Public atype As Integer
            Public j1Step As Integer
            Public j2Step As Integer
        End Structure

        ''' <summary>
        ''' A load combination. doublevalue is True when its results are a max/min pair.
        ''' </summary>
        Public Structure S_Combo
            Public Name As String
            Public alive As Boolean
            Public resultsavailable As Boolean
            Public doublevalue As Boolean
        End Structure

        ''' <summary>
        ''' A solid object.
        ''' </summary>
        Public Structure S_SolidObject
            Public alive As Boolean
        End Structure

        ''' <summary>
        ''' A solid property. The dialogs only have the list refreshed; the name is here because a
        ''' structure needs one field.
        ''' </summary>
        Public Structure S_SolidProp
            Public name As String
        End Structure

        ''' <summary>
        ''' Analysis case types, the values of S_AnalysisCase.casetype. The numbers put the names
        ''' in the same groups as the numeric case types of the display dialogs: step 1, 2, 4, 9
        ''' and 13; mode 3 and 10; time 5 to 8; steady state 11; power spectral density 12.
        ''' </summary>
        Public Enum eCaseType
            LinStatic = 1
            NLStatic = 2
            ResponseSpectrum = 3
            Movingload = 4
            Modal = 5
            LinModHist = 6
            NLModalFNA = 7
            NLModFNA = 8
            Buckling = 9
            RespCombo = 10
            SteadyState = 11
            PowerSpectDen = 12
            NonLinear = 13
        End Enum

#End Region

#Region " Unit Parents "

        ''' <summary>
        ''' Cable mass; mpl (mass per length) gives the unit of the mass box.
        ''' </summary>
        Public Structure TYFMass
            <MultiValueConverter(GetType(TextBoxUnitConverter)), Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
            Public mpl As Double
        End Structure

        ''' <summary>
        ''' Cable end offset; P gives the unit of the offset boxes.
        ''' </summary>
        Public Structure TYFOffset
            <UnitType(cDisplayUnit.eType.Length), MultiValueConverter(GetType(TextBoxUnitConverter)), Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
            Public P As Double
        End Structure

        ''' <summary>
        ''' Frame hinge overwrites; AutoSubdivideRelLength gives the unit of the relative length box.
        ''' </summary>
        Public Structure S_HingeOverwrites
            <MultiValueConverter(GetType(TextBoxUnitConverter)), Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
            Public AutoSubdivideRelLength As Double
        End Structure

#End Region

#Region " Frame Hinges "

        ''' <summary>
        ''' The hinges assigned to one frame object. Hinge and hresult are 1-based: entries 1 to
        ''' nhinge are used and entry 0 is not.
        ''' </summary>
        Public Structure S_FrameHingeAssign
            Public nhinge As Integer
            Public Hinge() As S_Hinge
            Public hresult() As S_HingeResult

            ''' <summary>
            ''' Empties the assignment: no hinges, and both arrays holding only the unused entry 0.
            ''' </summary>
            Public Sub Initialize()
                nhinge = 0
                ReDim Hinge(0)
                ReDim hresult(0)
            End Sub

            ''' <summary>
            ''' Returns a copy with arrays of its own, so changing the copy leaves this one as it is.
            ''' </summary>
            Public Function Clone() As S_FrameHingeAssign
                Dim myClone As New S_FrameHingeAssign
                myClone.nhinge = nhinge
                ReDim myClone.Hinge(UBound(Hinge))
                For i As Integer = 0 To UBound(Hinge)
                    myClone.Hinge(i) = Hinge(i).Clone
                Next
                ReDim myClone.hresult(UBound(hresult))
                For i As Integer = 0 To UBound(hresult)
                    myClone.hresult(i) = hresult(i).Clone
                Next
                Return myClone
            End Function
        End Structure

        ''' <summary>
        ''' One hinge on a frame object at relative distance drel. An ipropass above 0 is the index
        ''' of its hinge property in SAPData.HingeProp; 0 marks an auto hinge, whose kind is
        ''' AutoHingeType (1 FEMA356, 2 Caltrans) and whose table and degree of freedom codes are in
        ''' FEMA356 or Caltrans.
        ''' </summary>
        Public Structure S_Hinge
            Public ipropass As Integer
            Public drel As Double
            Public AutoHingeType As Integer
            Public FEMA356 As S_AutoHingeFEMA356
            Public Caltrans As S_AutoHingeCaltrans

            ''' <summary>
            ''' Sets every member back to zero.
            ''' </summary>
            Public Sub Initialize()
                ipropass = 0
                drel = 0
                AutoHingeType = 0
                FEMA356 = New S_AutoHingeFEMA356
                Caltrans = New S_AutoHingeCaltrans
            End Sub

            ''' <summary>
            ''' All members are values, so the copy returned is a full one.
            ''' </summary>
            Public Function Clone() As S_Hinge
                Return Me
            End Function
        End Structure

        ''' <summary>
        ''' FEMA356 auto hinge: table 1 to 5, and dof 1 to 6 (M2, M3, M2-M3, P-M2, P-M3, P-M2-M3).
        ''' </summary>
        Public Structure S_AutoHingeFEMA356
            Public table As Integer
            Public dof As Integer
        End Structure

        ''' <summary>
        ''' Caltrans auto hinge: dof 1 to 6, coded as for FEMA356.
        ''' </summary>
        Public Structure S_AutoHingeCaltrans
            Public dof As Integer
        End Structure

        ''' <summary>
        ''' The analysis result of one assigned hinge. The dialogs only reset, copy and resize these
        ''' entries along with the hinges; status is here because a structure needs one field.
        ''' </summary>
        Public Structure S_HingeResult
            Public status As Integer

            Public Sub Initialize()
                status = 0
            End Sub

            Public Function Clone() As S_HingeResult
                Return Me
            End Function
        End Structure

#End Region

#Region " Bridge Layout "

        ''' <summary>
        ''' A bridge layout line: its points 1 to NumberBridgeLayoutPoints, given in coordinate
        ''' system csys.
        ''' </summary>
        Public Structure S_BridgeLayout
            Public csys As Integer
            Public NumberBridgeLayoutPoints As Integer
            Public BridgeLayoutPoint() As S_BridgeLayoutPoint
        End Structure

        ''' <summary>
        ''' A layout point at its station. ShowThisPoint 1 marks it in plan, 2 in elevation, 3 in
        ''' both.
        ''' </summary>
        Public Structure S_BridgeLayoutPoint
            Public x As Double
            Public y As Double
            Public z As Double
            Public station As Double
            Public ShowThisPoint As Integer

            ''' <summary>
            ''' All members are values, so the copy returned is a full one.
            ''' </summary>
            Public Function Clone() As S_BridgeLayoutPoint
                Return Me
            End Function
        End Structure

#End Region

    End Module

End Namespace
