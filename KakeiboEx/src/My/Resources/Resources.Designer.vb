Namespace My.Resources

    ''' <summary>
    '''   現在の名前空間において分類されている強く型指定されたリソース クラスです。
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '   Resources.Designer.vb のコメントを参照してください。
        ''' <summary>
        '''   この強く型指定されたクラスで使用しているキャッシュされた ResourceManager インスタンスを返します。
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("KakeiboEx.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '   Resources.Designer.vb のコメントを参照してください。
        ''' <summary>
        '''   すべてについて、現在のスレッドの CurrentUICulture プロパティをオーバーライドします
        '''   現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>
        '''   new のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property _new() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("new", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   chart1 のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property chart1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("chart1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   chart2 のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property chart2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("chart2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   clip のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property clip() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clip", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   close のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property close() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("close", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   csvimport のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property csvimport() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("csvimport", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   detail のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property detail() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("detail", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   help のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property help() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("help", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   inpay のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property inpay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inpay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   mente のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property mente() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mente", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   msearch のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property msearch() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msearch", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   open のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property open() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("open", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   outpay のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property outpay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("outpay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   proc のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property proc() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("proc", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   save のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property save() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   sum のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property sum() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sum", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   trninpay のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property trninpay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trninpay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        '''   trnoutpay のような (System.Drawing.Bitmap) の型と等しいローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property trnoutpay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trnoutpay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
