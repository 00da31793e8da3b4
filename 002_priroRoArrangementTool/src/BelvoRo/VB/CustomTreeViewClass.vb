' A TreeView that can show check boxes with a margin beside the node images, hide or show the
' check box of a single node, and ignore double-clicks on a check box. CheckBoxesWithMargin builds
' a widened copy of the image list and keeps the original in imageListOriginal, so switching it
' off can put the original back. HideCheckBox and ShowCheckBox set a node's state image with a
' native TVM_SETITEM message. WndProc drops a left double-click that lands on a state image before
' the base control sees it.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Partial Public Class CustomTreeViewClass
    Inherits TreeView

    Private Const WM_LBUTTONDBLCLK As Integer = &H203
    Private Const WM_RBUTTONDOWN As Integer = &H204
    ''' <summary>
    ''' Set only while the widened list is in use; it also stops a second True from widening the
    ''' list again.
    ''' </summary>
    Private imageListOriginal As ImageList

    Private Const TVIF_STATE As Integer = &H8
    Private Const TVIS_STATEIMAGEMASK As Integer = &HF000
    Private Const TV_FIRST As Integer = &H1100
    Private Const TVM_SETITEM As Integer = TV_FIRST + 63

    ''' <summary>
    ''' True turns CheckBoxes on and widens the images once; False turns boxes off and restores
    ''' the saved list.
    ''' </summary>
    Public WriteOnly Property CheckBoxesWithMargin() As Boolean
        Set(ByVal value As Boolean)
            ' With boxes on, True acts only if no list is saved yet and False always acts; with
            ' boxes off, True acts and False does nothing.
            Dim fAction As Boolean = False
            Dim fShowMargin As Boolean = False
            If CheckBoxes Then
                If value Then
                    If imageListOriginal Is Nothing Then
                        fAction = True
                        fShowMargin = True
                    End If
                Else
                    fAction = True
                    fShowMargin = False
                End If
            Else
                If value Then
                    fAction = True
                    fShowMargin = True
                End If
            End If
            If fAction = True Then
                If fShowMargin = True Then
                    If CheckBoxes = False Then
                        CheckBoxes = True
                    End If
                    ' With no image list, only the check boxes change and nothing is saved, so a
                    ' later True with boxes on still widens once a list appears.
                    If ImageList IsNot Nothing Then
                        imageListOriginal = ImageList
                        ' Each image is drawn 2 pixels in from the left on an 18 by 16 bitmap; a
                        ' 16 by 16 icon then covers x 2 to 17 and leaves a 2 pixel gap before it.
                        Dim offset As New Point(2, 0)
                        Dim size As New Size(18, 16)
                        ImageList = New ImageList()
                        ImageList.ImageSize = size
                        ImageList.ColorDepth = imageListOriginal.ColorDepth

                        ' Same order as the saved list, so index positions stay valid. Images are
                        ' read by index, since those added without a key share the key "".
                        Dim keys = imageListOriginal.Images.Keys
                        For i As Integer = 0 To keys.Count - 1
                            Dim bitmap As New Bitmap(size.Width, size.Height)
                            Using g As Graphics = Graphics.FromImage(bitmap)
                                g.DrawImage(imageListOriginal.Images(i), offset)
                            End Using
                            ImageList.Images.Add(keys(i), bitmap)
                        Next
                    End If
                Else
                    If CheckBoxes Then
                        CheckBoxes = False
                    End If
                    ' Restoring and clearing the saved list lets the next True build a fresh
                    ' widened copy from the current original.
                    If imageListOriginal IsNot Nothing Then
                        ImageList = imageListOriginal
                        imageListOriginal = Nothing
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Native tree-item record that TVM_SETITEM reads; only mask, hItem, state and stateMask are
    ''' filled in here.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=Runtime.InteropServices.CharSet.Auto)> _
    Private Structure TVITEM
        Public mask As Integer
        Public hItem As IntPtr
        Public state As Integer
        Public stateMask As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> _
        Public lpszText As String
        Public cchTextMax As Integer
        Public iImage As Integer
        Public iSelectedImage As Integer
        Public cChildren As Integer
        Public lParam As IntPtr
    End Structure

    <Runtime.InteropServices.DllImport("user32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByRef lParam As TVITEM) As IntPtr
    End Function

    Public Sub HideCheckBox(ByVal node As TreeNode)
        Dim tvi As New TVITEM()
        tvi.hItem = node.Handle
        tvi.mask = TVIF_STATE
        ' The mask limits the change to the state-image bits, and state 0 in those bits means no
        ' state image, so the box disappears.
        tvi.stateMask = TVIS_STATEIMAGEMASK
        tvi.state = 0
        ' Me.Handle and node.Handle create the native handles if they do not exist yet; the
        ' message's return value is ignored.
        SendMessage(Me.Handle, TVM_SETITEM, IntPtr.Zero, tvi)
    End Sub

    Public Sub ShowCheckBox(ByVal node As TreeNode)
        Dim tvi As New TVITEM()
        tvi.hItem = node.Handle
        tvi.mask = TVIF_STATE
        tvi.stateMask = TVIS_STATEIMAGEMASK
        ' 4096 is &H1000, which puts index 1 into the &HF000 state-image bits and selects the
        ' first state image.
        tvi.state = 4096
        SendMessage(Me.Handle, TVM_SETITEM, IntPtr.Zero, tvi)
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        If (m.Msg = WM_LBUTTONDBLCLK) Then
            ' LParam packs the click's client x in its low word and y in its high word, and
            ' Point(Integer) unpacks them in that order.
            Dim node As TreeViewHitTestInfo = HitTest(New Point(m.LParam.ToInt32))
            If node IsNot Nothing And node.Location = TreeViewHitTestLocations.StateImage Then
                ' A double-click on a check box is answered with zero and never reaches the base
                ' control; double-clicks elsewhere pass through.
                m.Result = IntPtr.Zero
                Return ' skip default processing
            End If
        End If
        MyBase.WndProc(m)
    End Sub
End Class
End Namespace
