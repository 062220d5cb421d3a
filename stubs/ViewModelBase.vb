' Replacement of the maker's UI framework (ZENLELIX.Core.UI): the view model base the dialogs
' derive from, written from its callers in src/. Only the members that the dialogs use.

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports ZENLELIX.ZENLELIXCommon

Namespace ZENLELIX.Core.UI

    ''' <summary>
    ''' Base of every dialog's view model: builds the view for a dialog identifier, binds its named
    ''' text boxes and template columns, validates it, and closes it on OK or Cancel.
    ''' </summary>
    Public MustInherit Class ViewModelBase
        Implements INotifyPropertyChanged

#Region " Fields "

        ''' <summary>
        ''' The view built by CreateView. Typed Object so that this class loads where WPF does not.
        ''' </summary>
        Protected _View As Object
        Protected _ActualViewAction As eViewAction = eViewAction.Undefined

        ''' <summary>
        ''' True while the host's model is unlocked; the host sets it when the lock state changes.
        ''' </summary>
        Public Shared ModelIsUnlockedShared As Boolean = True

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raised by the host (RaiseUnitsChanged) when the display units change.
        ''' </summary>
        Public Shared Event UnitsChanged()

        ''' <summary>
        ''' Raised by the host (RaisePresentCoordSystemChanged) when the present coordinate system changes.
        ''' </summary>
        Public Shared Event PresentCoordSystemChanged()

#End Region

#Region " Properties "

        Public ReadOnly Property View As ViewBase
            Get
                Return CType(_View, ViewBase)
            End Get
        End Property

        ''' <summary>
        ''' False once OK closed the view; a view closed any other way counts as cancelled.
        ''' </summary>
        Public Property ViewCancelled As Boolean = True

        Public ReadOnly Property ModelIsLocked As Boolean
            Get
                Return Not ModelIsUnlockedShared
            End Get
        End Property

        Public Overridable ReadOnly Property SAP2000HelpTopic As eSAP2000HelpTopic
        Public Overridable ReadOnly Property ZENLELIXBridgeHelpTopic As eZENLELIXBridgeHelpTopic

#End Region

#Region " Host notifications "

        Public Shared Sub RaiseUnitsChanged()
            RaiseEvent UnitsChanged()
        End Sub

        Public Shared Sub RaisePresentCoordSystemChanged()
            RaiseEvent PresentCoordSystemChanged()
        End Sub

        Protected Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Makes the text box bound to this value show it again, e.g. in new units.
        ''' </summary>
        Protected Sub OnPropertyChanged(ByVal value As cValueDouble)
            If value IsNot Nothing Then value.Refresh()
        End Sub

#End Region

#Region " View "

        ''' <summary>
        ''' The framework has no views of its own: the program's view model maps its identifiers.
        ''' </summary>
        Public Overridable Function GetView(ByVal windowEnum As ClassEnum) As ViewBase
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the view and, before returning, hands every named TextBox to SetTextBox and every
        ''' DataGridTemplateColumn to SetDataGridColumn, then makes this its DataContext and lays the
        ''' view's content out.
        ''' </summary>
        Protected Sub CreateView(ByVal windowEnum As ClassEnum, Optional ByVal owner As Window = Nothing)
            Dim newView As ViewBase = GetView(windowEnum)
            _View = newView
            If newView Is Nothing Then Return
            If owner IsNot Nothing Then newView.Owner = owner
            For Each element As DependencyObject In LogicalDescendants(newView)
                If TypeOf element Is TextBox Then
                    Dim box As TextBox = CType(element, TextBox)
                    If box.Name <> "" Then SetTextBox(box, box.Name)
                ElseIf TypeOf element Is DataGrid Then
                    For Each column As DataGridColumn In CType(element, DataGrid).Columns
                        If TypeOf column Is DataGridTemplateColumn Then
                            Dim templateColumn As DataGridTemplateColumn = CType(column, DataGridTemplateColumn)
                            SetDataGridColumn(templateColumn, templateColumn.SortMemberPath, Not templateColumn.IsReadOnly)
                        End If
                    Next
                End If
            Next
            ' The values SetTextBox creates exist before the bindings first read the view model.
            newView.DataContext = Me
            ' Lays the content out now, so that a view model drawing on a canvas right after
            ' CreateView reads its real ActualWidth and ActualHeight.
            Dim content As UIElement = TryCast(newView.Content, UIElement)
            If content IsNot Nothing Then
                content.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                content.Arrange(New Rect(content.DesiredSize))
            End If
        End Sub

        Private Shared Iterator Function LogicalDescendants(ByVal parent As DependencyObject) As IEnumerable(Of DependencyObject)
            For Each child As Object In LogicalTreeHelper.GetChildren(parent)
                If TypeOf child Is DependencyObject Then
                    Yield CType(child, DependencyObject)
                    For Each descendant As DependencyObject In LogicalDescendants(CType(child, DependencyObject))
                        Yield descendant
                    Next
                End If
            Next
        End Function

        Public Overridable Function SetTextBox(ByRef oneTextBox As TextBox, ByVal propertyName As String) As Boolean
            Return False
        End Function

        Public Overridable Function SetDataGridColumn(ByRef oneDataGridColumn As DataGridTemplateColumn, ByVal propertyName As String, ByVal alwaysEnabled As Boolean) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Creates the value from the saved one, in the unit of ownerType.ownerProperty, and binds
        ''' the box to propertyName through that member's converter and validation rules.
        ''' </summary>
        Protected Sub SetTextBoxDouble(ByVal oneTextBox As TextBox, ByVal propertyName As String, ByVal ownerType As Type, ByVal ownerProperty As String,
                                       ByVal savedValue As Double, ByRef value As cValueDouble)
            Dim member As Reflection.MemberInfo = ownerType.GetMember(ownerProperty)(0)
            value = New cValueDouble(savedValue, UnitTypeAttribute.GetUnitType(member))
            BindTextBox(oneTextBox, propertyName, member)
        End Sub

        Protected Sub SetTextBoxInteger(ByVal oneTextBox As TextBox, ByVal propertyName As String, ByVal ownerType As Type, ByVal ownerProperty As String,
                                        ByVal savedValue As Integer, ByRef value As cValueInteger)
            Dim member As Reflection.MemberInfo = ownerType.GetMember(ownerProperty)(0)
            value = New cValueInteger(savedValue, UnitTypeAttribute.GetUnitType(member))
            BindTextBox(oneTextBox, propertyName, member)
        End Sub

        Private Shared Sub BindTextBox(ByVal oneTextBox As TextBox, ByVal propertyName As String, ByVal member As Reflection.MemberInfo)
            Dim converter = CType(Attribute.GetCustomAttribute(member, GetType(MultiValueConverterAttribute)), MultiValueConverterAttribute)
            Dim rules = CType(Attribute.GetCustomAttribute(member, GetType(ValidationAttribute)), ValidationAttribute)
            Dim binding As BindingBase
            Dim ruleList As Collection(Of ValidationRule)
            If converter IsNot Nothing Then
                Dim multi As New MultiBinding With {.Converter = CType(Activator.CreateInstance(converter.ConverterType), IMultiValueConverter), .Mode = BindingMode.TwoWay}
                multi.Bindings.Add(New Binding(propertyName & ".Value"))
                multi.Bindings.Add(New Binding(propertyName) With {.Mode = BindingMode.OneWay})
                ruleList = multi.ValidationRules
                binding = multi
            Else
                Dim plain As New Binding(propertyName & ".Value") With {.Mode = BindingMode.TwoWay}
                ruleList = plain.ValidationRules
                binding = plain
            End If
            If rules IsNot Nothing Then
                For Each ruleType As Type In rules.RuleTypes
                    ruleList.Add(CType(Activator.CreateInstance(ruleType), ValidationRule))
                Next
            End If
            oneTextBox.SetBinding(TextBox.TextProperty, binding)
        End Sub

        ''' <summary>
        ''' Gives the template column its header and cell templates bound to the row's property;
        ''' the unit comes from rowType.rowProperty. The cell can be edited unless enabledStatus is False.
        ''' </summary>
        Protected Sub SetDataGridTextColumnBinding(ByVal oneDataGridColumn As DataGridTemplateColumn, ByVal propertyName As String, ByVal rowType As Type, ByVal rowProperty As String,
                                                   ByRef columnInfo As cDataGridColumnInfo, ByVal header As String,
                                                   Optional ByVal alignment As TextAlignment = TextAlignment.Left,
                                                   Optional ByVal enabledStatus As eEnabledStatus = eEnabledStatus.True)
            columnInfo = New cDataGridColumnInfo(propertyName, header, UnitTypeAttribute.GetUnitType(rowType.GetMember(rowProperty)(0)), enabledStatus <> eEnabledStatus.False)
            oneDataGridColumn.Header = header
            Dim cell As New FrameworkElementFactory(GetType(TextBlock))
            cell.SetBinding(TextBlock.TextProperty, New Binding(rowProperty))
            cell.SetValue(TextBlock.TextAlignmentProperty, alignment)
            oneDataGridColumn.CellTemplate = New DataTemplate With {.VisualTree = cell}
            oneDataGridColumn.IsReadOnly = Not columnInfo.Enabled
            If columnInfo.Enabled Then
                Dim editor As New FrameworkElementFactory(GetType(TextBox))
                ' A trigger of its own, so the edit reaches the row when the box loses focus, e.g. to
                ' OK or Apply, and not only when the grid commits the row.
                editor.SetBinding(TextBox.TextProperty, New Binding(rowProperty) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.LostFocus})
                editor.SetValue(TextBox.TextAlignmentProperty, alignment)
                oneDataGridColumn.CellEditingTemplate = New DataTemplate With {.VisualTree = editor}
            End If
        End Sub

        ''' <summary>
        ''' True when no control of the view has a validation error; otherwise shows the message.
        ''' </summary>
        Protected Function ValidateView(ByVal view As Object) As Boolean
            For Each element As DependencyObject In LogicalDescendants(CType(view, DependencyObject))
                If System.Windows.Controls.Validation.GetHasError(element) Then
                    ShowViewValidationErrorMessage()
                    Return False
                End If
            Next
            Return True
        End Function

        Protected Overridable Sub ShowViewValidationErrorMessage()
            Validation.ShowValidationErrorMessageForTextBoxOKAndApply()
        End Sub

        Protected Sub EnumVisualForButton(ByVal view As DependencyObject, ByVal name As String, ByRef button As Button)
            button = CType(FindByNameOrTag(view, name, GetType(Button)), Button)
        End Sub

        Protected Sub EnumVisualForCanvas(ByVal view As DependencyObject, ByVal name As String, ByRef canvas As Canvas)
            canvas = CType(FindByNameOrTag(view, name, GetType(Canvas)), Canvas)
        End Sub

        Private Shared Function FindByNameOrTag(ByVal view As DependencyObject, ByVal name As String, ByVal controlType As Type) As FrameworkElement
            If view Is Nothing Then Return Nothing
            For Each element As DependencyObject In LogicalDescendants(view)
                Dim control As FrameworkElement = TryCast(element, FrameworkElement)
                If control IsNot Nothing AndAlso controlType.IsInstanceOfType(control) AndAlso
                   (control.Name = name OrElse name.Equals(control.Tag)) Then Return control
            Next
            Return Nothing
        End Function

#End Region

#Region " OK and Cancel "

        Protected Overridable Function DefaultViewAction() As eViewAction
            Return eViewAction.Undefined
        End Function

        Protected Overridable Sub OK()
            ViewCancelled = False
            CloseView()
        End Sub

        Protected Sub Cancel()
            ViewCancelled = True
            CloseView()
        End Sub

        Private Sub CloseView()
            If View IsNot Nothing AndAlso View.IsLoaded Then View.Close()
        End Sub

#End Region

#Region " Nested types "

        ''' <summary>
        ''' A command that runs its action; CanExecute is True unless a derived command says otherwise.
        ''' </summary>
        Public Class DelegateCommand
            Implements ICommand

            Private ReadOnly _Action As Action

            Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

            Public Sub New(ByVal action As Action)
                _Action = action
            End Sub

            Public Overridable Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
                Return True
            End Function

            Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
                _Action.Invoke()
            End Sub

            Public Sub RaiseCanExecuteChanged()
                RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
            End Sub

        End Class

        ''' <summary>
        ''' A value shown in a text box with the unit of its type; raises PropertyChanged when it is set.
        ''' </summary>
        Public Class cValue(Of T)
            Implements INotifyPropertyChanged

            Private _Value As T

            Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

            Public Sub New(ByVal value As T, ByVal unitType As cDisplayUnit.eType)
                _Value = value
                Me.UnitType = unitType
            End Sub

            Public ReadOnly Property UnitType As cDisplayUnit.eType

            Public Property Value As T
                Get
                    Return _Value
                End Get
                Set(ByVal value As T)
                    ' Raised on every set: writing the same value again makes its text box show
                    ' it anew, e.g. after a change of units.
                    _Value = value
                    Refresh()
                End Set
            End Property

            Public ReadOnly Property UnitsText As String
                Get
                    Return cDisplayUnit.GetUnitsText(UnitType)
                End Get
            End Property

            Public Sub Refresh()
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
            End Sub

        End Class

        Public Class cValueDouble
            Inherits cValue(Of Double)

            Public Sub New(ByVal value As Double, ByVal unitType As cDisplayUnit.eType)
                MyBase.New(value, unitType)
            End Sub

        End Class

        Public Class cValueInteger
            Inherits cValue(Of Integer)

            Public Sub New(ByVal value As Integer, ByVal unitType As cDisplayUnit.eType)
                MyBase.New(value, unitType)
            End Sub

        End Class

#End Region

    End Class

End Namespace
