Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PS4PKGViewerNS.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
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
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property backImg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("backImg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property fileImg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fileImg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property folderImg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folderImg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property mp4Img() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mp4Img", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property pngImg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("pngImg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;html&gt;
        ''' 	&lt;head&gt;
        ''' 		&lt;style type=&quot;text/css&quot;&gt;
        ''' 			body {color:#3D3D3D;}
        ''' 			h1 {color:#990000;}
        ''' 			a:link {color:#000000}
        ''' 			a:active {color:#990000}
        ''' 			a:visited {color:#000000}
        ''' 			a:hover {color:#990000}
        ''' 			a:focus {color:#990000}
        ''' 		&lt;/style&gt;
        ''' 	&lt;/head&gt;
        ''' 	&lt;body&gt;&lt;div align=&quot;center&quot;&gt;
        ''' 		&lt;img height=&quot;48&quot; src=&quot;icon.png&quot; width=&quot;48&quot;&gt;
        ''' 		&lt;h2&gt;PS4Tool &lt;strong&gt;.PKG Viewer v1.5&lt;/str [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property Readme() As String
            Get
                Return ResourceManager.GetString("Readme", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property searchImg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("searchImg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property sfoImg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sfoImg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property wavImg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wavImg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
