' Replacement for the VB6 compatibility runtime (VBLibrary): VB6 control arrays (VB6ControlArray),
' which route an element's Click to the owning form's "<array>_Click(Index)" as VB6 did, and
' VB6Button, the toolbar button passed with toolbar click events.

Imports System.Reflection
Imports System.Runtime.ExceptionServices

Namespace VBLibrary

    ''' <summary>
    ''' A VB6 control array built from the numbered designer controls (or menu items) named
    ''' "&lt;array&gt;_NNN". A Click on an element calls the owning form's method
    ''' "&lt;array&gt;_Click(ByRef Index As Short)" (public or not) with Index = NNN, so
    ''' mnuPtoOpc_004 calls mnuPtoOpc_Click(4).
    ''' </summary>
    Public Class VB6ControlArray(Of T)

        Public Sub New(ByVal items As T())
            For Each item As T In items
                Dim element As Object = item
                If TypeOf element Is ToolStripItem Then
                    AddHandler DirectCast(element, ToolStripItem).Click, AddressOf ElementClick
                ElseIf TypeOf element Is Control Then
                    AddHandler DirectCast(element, Control).Click, AddressOf ElementClick
                End If
            Next
        End Sub

        Private Sub ElementClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim name As String
            Dim owner As Form
            If TypeOf sender Is ToolStripItem Then
                name = DirectCast(sender, ToolStripItem).Name
                owner = FormOf(DirectCast(sender, ToolStripItem))
            Else
                name = DirectCast(sender, Control).Name
                owner = DirectCast(sender, Control).FindForm()
            End If

            Dim arrayName As String = Nothing
            Dim index As Integer
            If owner Is Nothing OrElse Not VB6ControlArrayName.TryParse(name, arrayName, index) Then Return

            Dim handler As MethodInfo = FindHandler(owner.GetType(), arrayName & "_Click")
            If handler Is Nothing Then Return

            Dim parameterType As Type = handler.GetParameters()(0).ParameterType
            If parameterType.IsByRef Then parameterType = parameterType.GetElementType()
            Try
                handler.Invoke(owner, New Object() {Convert.ChangeType(index, parameterType)})
            Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
        End Sub

        ' The form that shows a menu item: up through the drop-downs to the menu strip.
        Private Shared Function FormOf(ByVal item As ToolStripItem) As Form
            Do
                Dim strip As ToolStrip = item.Owner
                Dim dropDown As ToolStripDropDown = TryCast(strip, ToolStripDropDown)
                If dropDown IsNot Nothing AndAlso dropDown.OwnerItem IsNot Nothing Then
                    item = dropDown.OwnerItem
                ElseIf strip IsNot Nothing Then
                    Return strip.FindForm()
                Else
                    Return Nothing
                End If
            Loop
        End Function

        ' An instance method of one parameter named methodName (any case, any access), searched
        ' from the form's class up through its base classes.
        Private Shared Function FindHandler(ByVal formType As Type, ByVal methodName As String) As MethodInfo
            Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly
            Dim current As Type = formType
            While current IsNot Nothing
                For Each method As MethodInfo In current.GetMethods(flags)
                    If String.Equals(method.Name, methodName, StringComparison.OrdinalIgnoreCase) AndAlso
                       method.GetParameters().Length = 1 Then
                        Return method
                    End If
                Next
                current = current.BaseType
            End While
            Return Nothing
        End Function

    End Class

    ''' <summary>Splits a control-array element name "&lt;array&gt;_NNN" into the array name and NNN.</summary>
    Friend Module VB6ControlArrayName

        Friend Function TryParse(ByVal elementName As String, ByRef arrayName As String, ByRef index As Integer) As Boolean
            If String.IsNullOrEmpty(elementName) Then Return False
            Dim cut As Integer = elementName.LastIndexOf("_"c)
            If cut <= 0 OrElse cut = elementName.Length - 1 Then Return False
            Dim digits As String = elementName.Substring(cut + 1)
            For Each c As Char In digits
                If c < "0"c OrElse c > "9"c Then Return False
            Next
            arrayName = elementName.Substring(0, cut)
            index = Integer.Parse(digits, Globalization.CultureInfo.InvariantCulture)
            Return True
        End Function

    End Module

    ''' <summary>A VB6 toolbar button: Key identifies it in the toolbar's click event.</summary>
    Public Class VB6Button
        Inherits ToolStripButton

        Public Property Key As String = ""

    End Class

End Namespace
