Namespace My.Resources
    
    '''<summary>
    '''  指定されたリソースなどを検索するための、厳密に型指定されたリソース クラスです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  このクラスで使われているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("priroRoArrangementTool.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property AddFolder16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AddFolder16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Anno16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Anno16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationArc16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationArc16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationBitmap16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationBitmap16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationFusen16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationFusen16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationGroup16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationGroup16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationLine16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationLine16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationLink16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationLink16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationMarker16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationMarker16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationPolygon16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationPolygon16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationRectangle16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationRectangle16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property AnnotationText16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AnnotationText16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Batch16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Batch16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property BatchOff16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("BatchOff16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property BatchOn16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("BatchOn16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Check16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Check16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property CheckOff16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("CheckOff16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Command16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Command16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Comment16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Comment16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Copy16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Copy16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property CopyCheck16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("CopyCheck16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Cut16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Cut16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property CutCheck16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("CutCheck16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property DB16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DB16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property DecodeQr16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DecodeQr16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Delete16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Delete16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property DeleteFile16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteFile16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Down16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Down16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property priroRoArrangement16_Full() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("priroRoArrangement16_Full", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property priroRoArrangementTool() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("priroRoArrangementTool", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property priroRoArrangementTool_Banner() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("priroRoArrangementTool_Banner", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Error16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Error16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property FileCopy16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("FileCopy16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property FileMove16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("FileMove16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Folder16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Folder16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property FolderClose16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderClose16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Home16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Home16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property If16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("If16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property ImagingXdw16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("ImagingXdw16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Info16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Info16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Loop16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Loop16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Macro16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Macro16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Mail16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Mail16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Move16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Move16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property NextCheck16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("NextCheck16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Number16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Number16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Ocr16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Ocr16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property PDF16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("PDF16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property PrintXdw16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("PrintXdw16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Process16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Process16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Qr16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Qr16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property ReadText16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("ReadText16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Script16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Script16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property SearchAnnotation16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("SearchAnnotation16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property SearchFile16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("SearchFile16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property SQL16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("SQL16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Up16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Up16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Warning16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Warning16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property WritePaper16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("WritePaper16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property WriteText16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("WriteText16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Xdw16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Xdw16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Zip16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Zip16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
