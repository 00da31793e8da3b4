' Carries an error message together with optional labelled details and the place where it was
' raised, and turns them into one line of text. The constructor records the calling class and
' method from the stack. Callers then set the properties, and CreateMessage joins the non-empty
' parts in a fixed order.
Namespace BelvoRo.VB.priroRoArrangementTool

    Public Class AppException
        Inherits Exception

        Sub New(message As String)
            MyBase.New(message)

            Dim lStack As New System.Diagnostics.StackTrace
            ' Frame 0 is this constructor, so frame 1 is the method that created the exception,
            ' which need not be the one that throws it.
            mCallerClassName = lStack.GetFrame(1).GetMethod().ReflectedType.Name
            mCallerMethodName = lStack.GetFrame(1).GetMethod().Name

        End Sub

        Private mTitleMessage As String = ""
        Public Property TitleMessage() As String
            Get
                Return mTitleMessage
            End Get
            Set(ByVal value As String)
                mTitleMessage = value
            End Set
        End Property

        Private mDetailMessage As String = ""
        Public Property DetailMessage() As String
            Get
                Return mDetailMessage
            End Get
            Set(ByVal value As String)
                mDetailMessage = value
            End Set
        End Property

        Private mMacroName As String = ""
        Public Property MacroName() As String
            Get
                Return mMacroName
            End Get
            Set(ByVal value As String)
                mMacroName = value
            End Set
        End Property

        Private mProcName As String = ""
        Public Property ProcName() As String
            Get
                Return mProcName
            End Get
            Set(ByVal value As String)
                ' Only the first non-empty value is kept; later assignments are ignored.
                If mProcName = "" Then
                    mProcName = value
                End If
            End Set
        End Property

        Private mDwApi As String = ""
        Public Property DwApi() As String
            Get
                Return mDwApi
            End Get
            Set(ByVal value As String)
                mDwApi = value
            End Set
        End Property

        Private mCallerClassName As String = ""
        Private mCallerMethodName As String = ""

        ''' <summary>
        ''' The order is title, Message, macro, detail, process name, DocuWorks API text, then
        ''' location. The macro, process and API parts are wrapped in labelled brackets, and because
        ''' each join is trimmed, empty parts leave no extra spaces.
        ''' </summary>
        Public Function CreateMessage() As String

            Dim lMessage As String = ""
            Dim lJoin(1) As String

            lJoin(0) = lMessage
            lJoin(1) = mTitleMessage
            lMessage = Trim(Join(lJoin, " "))

            lJoin(0) = lMessage
            lJoin(1) = Message
            lMessage = Trim(Join(lJoin, " "))

            lJoin(0) = lMessage
            If mMacroName <> "" Then
                mMacroName = "マクロ[" + mMacroName + "]"
            End If
            lJoin(1) = mMacroName
            lMessage = Trim(Join(lJoin, " "))

            lJoin(0) = lMessage
            lJoin(1) = mDetailMessage
            ' The detail part is joined with a tab rather than a space. The regex strips a leading
            ' or trailing tab left by an empty side, since Trim removes spaces only.
            lMessage = System.Text.RegularExpressions.Regex.Replace(Join(lJoin, vbTab), "^\t|\t$", "")

            lJoin(0) = lMessage
            If mProcName <> "" Then
                mProcName = "処理名[" + mProcName + "]"
            End If
            lJoin(1) = mProcName
            lMessage = Trim(Join(lJoin, " "))

            lJoin(0) = lMessage
            If mDwApi <> "" Then
                mDwApi = "DocuWorksAPIのエラーメッセージ[" + mDwApi + "]"
            End If
            lJoin(1) = mDwApi
            lMessage = Trim(Join(lJoin, " "))

            lJoin(0) = lMessage
            ' With title "T", message "M", detail "D" and caller Foo.Bar, the result is "T M", a
            ' tab, then "D 発生場所[Foo.Bar]".
            lJoin(1) = "発生場所[" + mCallerClassName + "." + mCallerMethodName + "]"
            lMessage = Trim(Join(lJoin, " "))

            Return lMessage

        End Function

    End Class

End Namespace
