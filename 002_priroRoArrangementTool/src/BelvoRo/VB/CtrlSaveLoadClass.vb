Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Copies the state of named controls into a DataClass and back, one thread per control name
''' below the thread vPath ("" for the data itself): a form's place and size, a TextBox's Text,
''' a CheckBox's or RadioButton's Checked.
''' </summary>
Public Class CtrlSaveLoadClass
    Private mForm As Form
    Private mGroups As New DataClass

    Public Sub New(ByVal vForm As Form)
        mForm = vForm
    End Sub

    ''' <summary>
    ''' The group of control names called vName; Save and Load take the names of every group.
    ''' </summary>
    Public Function Group(ByVal vName As String) As CtrlSaveLoadGroupClass
        Return New CtrlSaveLoadGroupClass(mGroups.CreateThread(vName))
    End Function

    Public Sub Save(ByVal vData As DataClass, ByVal vPath As String, ByVal vControls As Control.ControlCollection)
        Dim vTarget As DataClass = If(vPath = "", vData, vData.CreateThread(vPath))
        For Each vName As String In ControlNames()
            Dim vControl As Control = FindControl(vName, vControls)
            If vControl Is Nothing Then Continue For
            Dim vThread As DataClass = vTarget.CreateThread(vName)
            If TypeOf vControl Is Form Then
                Dim vForm As Form = CType(vControl, Form)
                Dim vBounds As System.Drawing.Rectangle = If(vForm.WindowState = FormWindowState.Normal, vForm.Bounds, vForm.RestoreBounds)
                vThread.AddData(vBounds.Left, "Left")
                vThread.AddData(vBounds.Top, "Top")
                vThread.AddData(vBounds.Width, "Width")
                vThread.AddData(vBounds.Height, "Height")
                vThread.AddData(vForm.WindowState.ToString(), "WindowState")
            ElseIf TypeOf vControl Is CheckBox Then
                vThread.AddData(CType(vControl, CheckBox).Checked.ToString(), "Checked")
            ElseIf TypeOf vControl Is RadioButton Then
                vThread.AddData(CType(vControl, RadioButton).Checked.ToString(), "Checked")
            ElseIf TypeOf vControl Is TextBox Then
                vThread.AddData(vControl.Text, "Text")
            End If
        Next
    End Sub

    Public Sub Load(ByVal vData As DataClass, ByVal vPath As String, ByVal vControls As Control.ControlCollection)
        Dim vSource As DataClass = If(vPath = "", vData, vData.Thread(vPath))
        If vSource Is Nothing Then Exit Sub
        For Each vName As String In ControlNames()
            Dim vControl As Control = FindControl(vName, vControls)
            Dim vThread As DataClass = vSource.Thread(vName)
            If vControl Is Nothing OrElse vThread Is Nothing Then Continue For
            If TypeOf vControl Is Form Then
                Dim vForm As Form = CType(vControl, Form)
                If vThread.Exists("Width") Then
                    vForm.StartPosition = FormStartPosition.Manual
                    vForm.Bounds = New System.Drawing.Rectangle(CInt(vThread.DataValue("Left")), CInt(vThread.DataValue("Top")), CInt(vThread.DataValue("Width")), CInt(vThread.DataValue("Height")))
                End If
                If vThread.DataValue("WindowState") = FormWindowState.Maximized.ToString() Then vForm.WindowState = FormWindowState.Maximized
            ElseIf TypeOf vControl Is CheckBox Then
                If vThread.Exists("Checked") Then CType(vControl, CheckBox).Checked = (vThread.DataValue("Checked") = "True")
            ElseIf TypeOf vControl Is RadioButton Then
                If vThread.Exists("Checked") Then CType(vControl, RadioButton).Checked = (vThread.DataValue("Checked") = "True")
            ElseIf TypeOf vControl Is TextBox Then
                If vThread.Exists("Text") Then vControl.Text = vThread.DataValue("Text")
            End If
        Next
    End Sub

    Private Function ControlNames() As List(Of String)
        Dim vNames As New List(Of String)
        For Each vGroup As String In mGroups.Key
            vNames.AddRange(mGroups.Thread(vGroup).Key)
        Next
        Return vNames
    End Function

    ''' <summary>
    ''' The form itself when vName is its name, else the first control of that name at any depth
    ''' of vControls (the form's controls when Nothing).
    ''' </summary>
    Private Function FindControl(ByVal vName As String, ByVal vControls As Control.ControlCollection) As Control
        If vName = mForm.Name Then Return mForm
        Dim vFound() As Control = If(vControls, mForm.Controls).Find(vName, True)
        Return If(vFound.Length > 0, vFound(0), Nothing)
    End Function
End Class
End Namespace
