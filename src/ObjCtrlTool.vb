' Reads and writes common properties (value, tooltip, enabled, visible and HTML attributes) of
' ASP.NET controls, found by ID on the page serving the current request. Two groups of wrappers
' share one set of late-bound worker methods. The "Control Value" wrappers find the control with a
' recursive depth-first FindControl that descends into child controls. The "Object Control Value"
' wrappers use FindCtrl, which asks only the given parent's naming container. In both, a Nothing
' parent means the current Page taken from HttpContext.Current.Handler, and the workers try
' members in turn, swallowing the exception a missing member raises, so a missing control or
' member gives Nothing, False or no change rather than an error.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MyWebTools.DDLTools

''' <summary>
''' Holds only Shared members and no fields, so a call depends only on its arguments and the current
''' HttpContext.
''' </summary>
Public Class ObjCtrlTool
#Region "Control Value"
    ''' <summary>
    ''' Starts the deep search at the current page; the CType cast fails with InvalidCastException
    ''' when the current handler is not a Page.
    ''' </summary>
    Public Shared Function FindControl(ByVal parCtrlName As String) As Control
        Dim tmpPage As Page
        tmpPage = CType(HttpContext.Current.Handler, Page)
        ' Page is a Control, so this call binds to the typed Control overload below rather than
        ' the Object one.
        Return FindControl(tmpPage, parCtrlName)
    End Function

    ''' <summary>
    ''' Late-bound on parParent, so any object exposing FindControl and Controls works at runtime.
    ''' The parent's own FindControl is asked first; only when it returns Nothing are the children
    ''' searched depth-first in Controls order, and the first hit at any depth is returned,
    ''' otherwise Nothing.
    ''' </summary>
    Public Shared Function FindControl(ByVal parParent As Object, ByVal parCtrlName As String) As Control
        Dim myControl As Control
        Dim foundControl As Control = Nothing
        myControl = Nothing
        If parParent Is Nothing Then
            parParent = CType(HttpContext.Current.Handler, Page)
        End If

        foundControl = parParent.FindControl(parCtrlName)
        If foundControl Is Nothing Then
            ' Descending child by child reaches controls inside nested naming containers, such as
            ' a control in a template, which a single Control.FindControl call on the parent does
            ' not see.
            For Each myControl In parParent.Controls
                foundControl = FindControl(myControl, parCtrlName)
                If Not foundControl Is Nothing Then Exit For
            Next
        End If
        Return foundControl
    End Function

    ''' <summary>
    ''' Same depth-first search typed as Control; unlike the Object overload, a Nothing Parent is
    ''' not replaced by the page, so Parent.FindControl throws NullReferenceException.
    ''' </summary>
    Public Shared Function FindControl(ByVal Parent As Control, ByVal ID As String) As Control
        Dim myControl As Control
        Dim foundControl As Control = Nothing
        myControl = Nothing

        foundControl = Parent.FindControl(ID)
        If foundControl Is Nothing Then
            For Each myControl In Parent.Controls
                foundControl = FindControl(myControl, ID)
                If Not foundControl Is Nothing Then Exit For
            Next
        End If
        Return foundControl
    End Function

    ''' <summary>
    ''' Returns the first control of the given Type whose named property equals PropertyValue,
    ''' walking Parent.Controls depth-first. A control of the matching type that fails the
    ''' comparison is not descended into; only controls of other types that have children are
    ''' searched further. For example, looking for a TextBox inside a Panel fails the Panel's type
    ''' test and recurses into its children.
    ''' </summary>
    Public Shared Function FindControl(ByVal Parent As Control, ByVal Type As Type, ByVal PropertyName As String, ByVal PropertyValue As Object) As Object

        Dim ObjControl As Control, prop As Object, FoundControl As Object

        For Each ObjControl In Parent.Controls
            If Type.IsInstanceOfType(ObjControl) Then
                prop = GetPropertyValue(ObjControl, PropertyName)
                ' Equals is the property value's own, so a property returning Nothing throws
                ' NullReferenceException, and a boxed Integer 5 does not equal a Long 5 passed as
                ' PropertyValue.
                If prop.Equals(PropertyValue) Then
                    Return ObjControl
                End If
            Else
                If ObjControl.Controls.Count > 0 Then
                    FoundControl = FindControl(ObjControl, Type, PropertyName, PropertyValue)
                    If FoundControl IsNot Nothing Then
                        Return FoundControl
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the property by name through TypeDescriptor; an unknown name makes the collection
    ''' indexer return Nothing, and GetValue then throws NullReferenceException.
    ''' </summary>
    Public Shared Function GetPropertyValue(ByVal Component As Object, ByVal PropertyName As String) As Object
        Return System.ComponentModel.TypeDescriptor.GetProperties(Component)(PropertyName).GetValue(Component)
    End Function

    ''' <summary>
    ''' Each wrapper in this region finds the control with the deep FindControl search and passes it
    ''' to the matching worker in the next region, which decides the result for a missing control or
    ''' member.
    ''' </summary>
    Public Shared Function GetControlToolTip(ByVal parCtrlName As String) As String
        Return GetCtrlToolTip(FindControl(parCtrlName))
    End Function
    Public Shared Function GetControlToolTip(ByVal parParent As Object, ByVal parCtrlName As String) As String
        Return GetCtrlToolTip(FindControl(parParent, parCtrlName))
    End Function

    Public Shared Sub SetControlToolTip(ByVal parCtrlName As String, ByVal parVal As Object)
        SetCtrlToolTip(FindControl(parCtrlName), parVal)
    End Sub
    Public Shared Sub SetControlToolTip(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parVal As Object)
        SetCtrlToolTip(FindControl(parParent, parCtrlName), parVal)
    End Sub

    Public Shared Function GetControlVal(ByVal parCtrlName As String) As Object
        Return GetCtrlVal(FindControl(parCtrlName))
    End Function
    Public Shared Function GetControlVal(ByVal parParent As Object, ByVal parCtrlName As String) As Object
        Return GetCtrlVal(FindControl(parParent, parCtrlName))
    End Function

    Public Shared Sub SetControlVal(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlVal As Object)
        SetCtrlVal(FindControl(parParent, parCtrlName), parCtrlVal)
    End Sub
    Public Shared Sub SetControlVal(ByVal parCtrlName As String, ByVal parCtrlVal As Object)
        ' Passing Nothing as the parent makes the search start at the current page.
        SetControlVal(Nothing, parCtrlName, parCtrlVal)
    End Sub

    ''' <summary>
    ''' A control that is not found reads as False, the same as a disabled one.
    ''' </summary>
    Public Shared Function GetControlEnabled(ByVal parParent As Object, ByVal parCtrlName As String) As Boolean
        Return GetCtrlEnabled(FindControl(parParent, parCtrlName))
    End Function
    Public Shared Function GetControlEnabled(ByVal parCtrlName As String) As Boolean
        Return GetControlEnabled(Nothing, parCtrlName)
    End Function

    Public Shared Sub SetControlEnabled(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlEnabled As Boolean)
        SetCtrlEnabled(FindControl(parParent, parCtrlName), parCtrlEnabled)
    End Sub
    Public Shared Sub SetControlEnabled(ByVal parCtrlName As String, ByVal parCtrlEnabled As Boolean)
        SetControlEnabled(Nothing, parCtrlName, parCtrlEnabled)
    End Sub

    Public Shared Sub SetControlVisible(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlVisible As Boolean)
        SetCtrlVisible(FindControl(parParent, parCtrlName), parCtrlVisible)
    End Sub
    Public Shared Sub SetControlVisible(ByVal parCtrlName As String, ByVal parCtrlVisible As Boolean)
        SetControlVisible(Nothing, parCtrlName, parCtrlVisible)
    End Sub

    Public Shared Function GetControlVisible(ByVal parParent As Object, ByVal parCtrlName As String) As Boolean
        Return GetCtrlVisible(FindControl(parParent, parCtrlName))
    End Function
    Public Shared Function GetControlVisible(ByVal parCtrlName As String) As Boolean
        Return GetControlVisible(Nothing, parCtrlName)
    End Function

    Public Shared Function GetControlAttributesVal(ByVal parCtrlName As String, ByVal parCtrlAttributesName As String) As Object
        Return GetCtrlAttributesVal(FindControl(parCtrlName), parCtrlAttributesName)
    End Function
    Public Shared Function GetControlAttributesVal(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlAttributesName As String) As Object
        Return GetCtrlAttributesVal(FindControl(parParent, parCtrlName), parCtrlAttributesName)
    End Function

    Public Shared Sub SetControlAttributesVal(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlAttributesName As String, ByVal parCtrlAttributesVal As String)
        SetCtrlAttributesVal(FindControl(parParent, parCtrlName), parCtrlAttributesName, parCtrlAttributesVal)
    End Sub
    Public Shared Sub SetControlAttributesVal(ByVal parCtrlName As String, ByVal parCtrlAttributesName As String, ByVal parCtrlAttributesVal As String)
        SetControlAttributesVal(Nothing, parCtrlName, parCtrlAttributesName, parCtrlAttributesVal)
    End Sub
#End Region

#Region "Object Control Value"
    ''' <summary>
    ''' Unlike FindControl, FindCtrl calls the parent's FindControl once and does not recurse, so a
    ''' control inside a nested naming container comes back as Nothing.
    ''' </summary>
    Public Shared Function FindCtrl(ByVal parCtrlName As String) As Object
        Dim tmpPage As Page
        tmpPage = CType(HttpContext.Current.Handler, Page)
        Return tmpPage.FindControl(parCtrlName)
    End Function
    ''' <summary>
    ''' A Nothing parent falls back to the current page; the FindControl call on parParent is
    ''' late-bound.
    ''' </summary>
    Public Shared Function FindCtrl(ByVal parParent As Object, ByVal parCtrlName As String) As Object
        If parParent Is Nothing Then
            parParent = CType(HttpContext.Current.Handler, Page)
        End If
        Return parParent.FindControl(parCtrlName)
    End Function

    Public Shared Function GetCtrlToolTip(ByVal parCtrlName As String) As String
        Return GetCtrlToolTip(FindCtrl(parCtrlName))
    End Function
    Public Shared Function GetCtrlToolTip(ByVal parParent As Object, ByVal parCtrlName As String) As String
        Return GetCtrlToolTip(FindCtrl(parParent, parCtrlName))
    End Function
    ''' <summary>
    ''' Tries ToolTip first, then Title. A control lacking a member raises a late-binding exception
    ''' that is swallowed, and Nothing is returned when neither member exists or the control is
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetCtrlToolTip(ByRef parCtrl As Object) As String
        If Not parCtrl Is Nothing Then
            Try
                Return parCtrl.ToolTip
            Catch exp As Exception
            End Try
            Try
                Return parCtrl.Title
            Catch exp As Exception
            End Try
        End If
        Return Nothing
    End Function

    Public Shared Sub SetCtrlToolTip(ByVal parCtrlName As String, ByVal parVal As Object)
        SetCtrlToolTip(FindCtrl(parCtrlName), parVal)
    End Sub
    Public Shared Sub SetCtrlToolTip(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parVal As Object)
        SetCtrlToolTip(FindCtrl(parParent, parCtrlName), parVal)
    End Sub
    ''' <summary>
    ''' Unlike the getter, both ToolTip and Title are attempted, so a control exposing both gets the
    ''' value in each.
    ''' </summary>
    Public Shared Sub SetCtrlToolTip(ByRef parCtrl As Object, ByVal parVal As Object)
        If Not parCtrl Is Nothing Then
            Try
                parCtrl.ToolTip = parVal
            Catch exp As Exception
            End Try
            Try
                parCtrl.Title = parVal
            Catch exp As Exception
            End Try
        End If
    End Sub

    Public Shared Function GetCtrlVal(ByVal parCtrlName As String) As Object
        Return GetCtrlVal(FindCtrl(parCtrlName))
    End Function
    Public Shared Function GetCtrlVal(ByVal parParent As Object, ByVal parCtrlName As String) As Object
        Return GetCtrlVal(FindCtrl(parParent, parCtrlName))
    End Function

    ''' <summary>
    ''' Uses the column name as the control ID and looks it up shallowly on the current page, so
    ''' each DataTable column pairs with an identically named control.
    ''' </summary>
    Public Shared Function GetCtrlVal(ByRef parObjCol As DataColumn) As Object
        Return GetCtrlVal(Nothing, parObjCol.ColumnName)
    End Function

    ''' <summary>
    ''' A CheckBox, including a RadioButton, which derives from it, yields its Boolean Checked.
    ''' Other controls try Text, SelectedValue and Value in that order, and the first member that
    ''' exists wins: a TextBox gives Text, and an HtmlInputText, which has no Text, gives Value. A
    ''' DropDownList already answers Text, since ListControl.Text returns the selected value.
    ''' </summary>
    Public Shared Function GetCtrlVal(ByRef parCtrl As Object) As Object
        If Not parCtrl Is Nothing Then
            If TypeOf parCtrl Is CheckBox Then
                Try
                    Return parCtrl.Checked
                Catch exp As Exception
                End Try
            Else
                Try
                    Return parCtrl.Text
                Catch exp As Exception
                End Try
                Try
                    Return parCtrl.SelectedValue
                Catch exp As Exception
                End Try
                Try
                    Return parCtrl.Value
                Catch exp As Exception
                End Try
            End If
        End If
        Return Nothing
    End Function

    Public Shared Sub SetCtrlVal(ByRef parParent As Object, ByVal parCtrlName As String, ByVal parCtrlVal As Object)
        SetCtrlVal(FindCtrl(parParent, parCtrlName), parCtrlVal)
    End Sub
    Public Shared Sub SetCtrlVal(ByVal parCtrlName As String, ByVal parCtrlVal As Object)
        SetCtrlVal(Nothing, parCtrlName, parCtrlVal)
    End Sub
    Public Shared Sub SetCtrlVal(ByRef parObjCol As DataColumn, ByVal parCtrlVal As Object)
        SetCtrlVal(Nothing, parObjCol.ColumnName, parCtrlVal)
    End Sub
    ''' <summary>
    ''' CheckBox and DropDownList are handled by type and return early. Any other control gets the
    ''' value's string form written to Text and then to Value, each in its own Try, so whichever
    ''' member exists receives it.
    ''' </summary>
    Public Shared Sub SetCtrlVal(ByRef parCtrl As Object, ByVal parCtrlVal As Object)
        If Not parCtrl Is Nothing Then
            If TypeOf parCtrl Is CheckBox Then
                Try
                    ' Concatenating with "" turns Nothing into an empty string instead of
                    ' throwing, so a Nothing value reaches the integer branch and unchecks the
                    ' box.
                    Dim tmpBoolStr As String = parCtrlVal & ""
                    ' Case-insensitive "true" and "false", which includes Boolean values whose
                    ' strings are "True" and "False", are assigned as they are and converted by
                    ' late binding.
                    If tmpBoolStr.ToLower = "true" OrElse tmpBoolStr.ToLower = "false" Then
                        parCtrl.Checked = parCtrlVal
                    Else
                        Dim tmpIntNum As Integer
                        ' A failed parse leaves tmpIntNum at 0, so "1" or "7" checks the box while
                        ' "0", "-3", "1.5", "yes" or "" uncheck it.
                        Integer.TryParse(tmpBoolStr, tmpIntNum)
                        If tmpIntNum > 0 Then
                            parCtrl.Checked = True
                        Else
                            parCtrl.Checked = False
                        End If
                    End If
                Catch exp As Exception
                End Try
                Exit Sub
            ElseIf TypeOf parCtrl Is DropDownList Then
                Try
                    ' Clears the current selection before DDLTools.SetDDLVal works on the item
                    ' list.
                    parCtrl.SelectedIndex = -1
                    DDLTools.SetDDLVal(parCtrl.Items, parCtrlVal)
                Catch exp As Exception
                End Try
                Exit Sub
            End If
            Try
                ' A Nothing value makes ToString throw here and in the Value attempts; each
                ' exception is caught, so nothing is written.
                parCtrl.Text = parCtrlVal.ToString
            Catch exp As Exception
            End Try
            Try
                parCtrl.Value = parCtrlVal.ToString
            Catch exp As Exception
            End Try
            Try
                parCtrl.Value = parCtrlVal.ToString
            Catch exp As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Variant of SetCtrlVal in which parAddItem picks the DropDownList path: DDLTools.SetDDLVal
    ''' when True, otherwise the index from DDLTools.FindIndex becomes SelectedIndex. Its CheckBox
    ''' branch assigns parCtrlVal to Checked directly, without SetCtrlVal's string and integer
    ''' handling, so a value that late binding cannot convert to Boolean leaves the box unchanged.
    ''' </summary>
    Public Shared Sub SetCtrlValByAddItem(ByRef parCtrl As Object, ByVal parCtrlVal As Object, ByVal parAddItem As Boolean)
        If Not parCtrl Is Nothing Then
            If TypeOf parCtrl Is CheckBox Then
                Try : parCtrl.Checked = parCtrlVal : Catch exp As Exception : End Try
                Exit Sub
            ElseIf TypeOf parCtrl Is DropDownList Then
                Try
                    parCtrl.SelectedIndex = -1
                    If parAddItem Then
                        DDLTools.SetDDLVal(parCtrl.Items, parCtrlVal)
                    Else
                        parCtrl.SelectedIndex = DDLTools.FindIndex(parCtrl.Items, parCtrlVal, Nothing)
                    End If
                Catch exp As Exception
                End Try
                Exit Sub
            End If
            Try : parCtrl.Text = parCtrlVal.ToString : Catch exp As Exception : End Try
            Try : parCtrl.Value = parCtrlVal.ToString : Catch exp As Exception : End Try
            Try : parCtrl.Value = parCtrlVal.ToString : Catch exp As Exception : End Try
        End If
    End Sub

    Public Shared Function GetCtrlEnabled(ByVal parParent As Object, ByVal parCtrlName As String) As Boolean
        Return GetCtrlEnabled(FindCtrl(parParent, parCtrlName))
    End Function
    Public Shared Function GetCtrlEnabled(ByVal parCtrlName As String) As Boolean
        Return GetCtrlEnabled(Nothing, parCtrlName)
    End Function

    Public Shared Sub SetCtrlEnabled(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlEnabled As Boolean)
        SetCtrlEnabled(FindCtrl(parParent, parCtrlName), parCtrlEnabled)
    End Sub
    Public Shared Sub SetCtrlEnabled(ByVal parCtrlName As String, ByVal parCtrlEnabled As Boolean)
        SetCtrlEnabled(Nothing, parCtrlName, parCtrlEnabled)
    End Sub

    ''' <summary>
    ''' Reads Enabled, which web controls have, and falls back to the inverse of Disabled, which
    ''' HTML controls have. Returns False when the control is Nothing or has neither member.
    ''' </summary>
    Public Shared Function GetCtrlEnabled(ByRef parCtrl As Object) As Boolean
        If Not parCtrl Is Nothing Then
            Try
                Return parCtrl.Enabled
            Catch exp As Exception
            End Try
            Try
                Dim isDisabled As Boolean = parCtrl.Disabled
                Return IIf(isDisabled, False, True)
            Catch exp As Exception
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sets Enabled and the inverse Disabled in separate Try blocks, so a control with only one of
    ''' the two still takes the setting.
    ''' </summary>
    Public Shared Sub SetCtrlEnabled(ByRef parCtrl As Object, ByVal parCtrlEnabled As Boolean)
        If Not parCtrl Is Nothing Then
            Try
                parCtrl.Enabled = parCtrlEnabled
            Catch exp As Exception
            End Try
            Try
                parCtrl.Disabled = IIf(parCtrlEnabled, False, True)
            Catch exp As Exception
            End Try
        End If
    End Sub

    Public Shared Sub SetCtrlVisible(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlVisible As Boolean)
        SetCtrlVisible(FindCtrl(parParent, parCtrlName), parCtrlVisible)
    End Sub
    Public Shared Sub SetCtrlVisible(ByVal parCtrlName As String, ByVal parCtrlVisible As Boolean)
        SetCtrlVisible(Nothing, parCtrlName, parCtrlVisible)
    End Sub
    Public Shared Sub SetCtrlVisible(ByRef parCtrl As Object, ByVal parCtrlVisible As Boolean)
        If Not parCtrl Is Nothing Then
            Try : parCtrl.Visible = parCtrlVisible : Catch exp As Exception : End Try
        End If
    End Sub

    ''' <summary>
    ''' Does the shallow lookup and the Visible read inline, with the same result as the worker
    ''' overload: False when the control or its Visible member is missing.
    ''' </summary>
    Public Shared Function GetCtrlVisible(ByVal parParent As Object, ByVal parCtrlName As String) As Boolean
        Dim tmpCtrl As Object
        tmpCtrl = FindCtrl(parParent, parCtrlName)
        If Not tmpCtrl Is Nothing Then
            Try : Return tmpCtrl.Visible : Catch exp As Exception : End Try
        End If
        Return False
    End Function
    Public Shared Function GetCtrlVisible(ByVal parCtrlName As String) As Boolean
        Return GetCtrlVisible(Nothing, parCtrlName)
    End Function
    Public Shared Function GetCtrlVisible(ByRef parCtrl As Object) As Boolean
        If Not parCtrl Is Nothing Then
            Try : Return parCtrl.Visible : Catch exp As Exception : End Try
        End If
        Return False
    End Function

    Public Shared Function GetCtrlAttributesVal(ByVal parCtrlName As String, ByVal parCtrlAttributesName As String) As Object
        Return GetCtrlAttributesVal(FindCtrl(parCtrlName), parCtrlAttributesName)
    End Function
    Public Shared Function GetCtrlAttributesVal(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlAttributesName As String) As Object
        Return GetCtrlAttributesVal(FindCtrl(parParent, parCtrlName), parCtrlAttributesName)
    End Function
    Public Shared Function GetCtrlAttributesVal(ByRef parObjCol As DataColumn, ByVal parCtrlAttributesName As String) As Object
        Return GetCtrlAttributesVal(Nothing, parObjCol.ColumnName, parCtrlAttributesName)
    End Function
    ''' <summary>
    ''' Not wrapped in Try, so a found control without an Attributes member passes the late-binding
    ''' exception to the caller; only a missing control returns Nothing.
    ''' </summary>
    Public Shared Function GetCtrlAttributesVal(ByRef parCtrl As Object, ByVal parCtrlAttributesName As String) As Object
        If Not parCtrl Is Nothing Then
            Return parCtrl.Attributes(parCtrlAttributesName)
        End If
        Return Nothing
    End Function

    Public Shared Sub SetCtrlAttributesVal(ByVal parParent As Object, ByVal parCtrlName As String, ByVal parCtrlAttributesName As String, ByVal parCtrlAttributesVal As String)
        SetCtrlAttributesVal(FindCtrl(parParent, parCtrlName), parCtrlAttributesName, parCtrlAttributesVal)
    End Sub
    Public Shared Sub SetCtrlAttributesVal(ByVal parCtrlName As String, ByVal parCtrlAttributesName As String, ByVal parCtrlAttributesVal As String)
        SetCtrlAttributesVal(Nothing, parCtrlName, parCtrlAttributesName, parCtrlAttributesVal)
    End Sub
    Public Shared Sub SetCtrlAttributesVal(ByRef parObjCol As DataColumn, ByVal parCtrlAttributesName As String, ByVal parCtrlAttributesVal As String)
        SetCtrlAttributesVal(Nothing, parObjCol.ColumnName, parCtrlAttributesName, parCtrlAttributesVal)
    End Sub
    ''' <summary>
    ''' No Try here either: a found control lacking Attributes throws, while a missing control is
    ''' ignored.
    ''' </summary>
    Public Shared Sub SetCtrlAttributesVal(ByRef parCtrl As Object, ByVal parCtrlAttributesName As String, ByVal parCtrlAttributesVal As String)
        If Not parCtrl Is Nothing Then
            parCtrl.Attributes.Add(parCtrlAttributesName, parCtrlAttributesVal)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' [DateOnly] = 4 gives it the same underlying value as [DateTime], counting from [Boolean] =
    ''' 0, so comparisons and Select Case cannot tell the two apart, and converting the number 4
    ''' back to the enum cannot show which one was meant.
    ''' </summary>
    Public Enum EnumDataType As Integer
        [Boolean]
        BooleanString
        [Byte]
        [Char]
        [DateTime]
        [Decimal]
        [Double]
        [Int16]
        [Int32]
        [Int64]
        [SByte]
        [Single]
        [String]
        [TimeSpan]
        [UInt16]
        [UInt32]
        [UInt64]
        [DateOnly] = 4
    End Enum
End Class
