Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ResultsManager3.Resources", GetType(Resources).Assembly)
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
        Friend ReadOnly Property doctypedirectory() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("doctypedirectory", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property doctypelocalmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("doctypelocalmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hyperlinkasset() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hyperlinkasset", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hyperlinkdocument() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hyperlinkdocument", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property mm11deadline() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mm11deadline", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property mmfillcolor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mmfillcolor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property mmiconmarker() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mmiconmarker", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property mmtagmarker() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mmtagmarker", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property mmtexttcolor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mmtexttcolor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property nextaction() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nextaction", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property none_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("none_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property novalue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("novalue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property priority() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("priority", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property query_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("query_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property rawasset0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rawasset0", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property rawasset1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rawasset1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property resourceasset() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("resourceasset", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property rmproject_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rmproject_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property rmsubproject_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rmsubproject_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_18() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_18", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_19() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_19", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_29() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_29", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_39() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_39", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_40() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_40", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_49() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_49", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_50() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_50", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_51() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_51", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_52() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_52", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_53() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_53", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_54() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_54", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_55() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_55", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_56() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_56", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_57() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_57", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_58() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_58", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_59() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_59", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_60() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_60", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_61() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_61", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_62() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_62", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_63() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_63", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_65() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_65", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_66() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_66", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_67() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_67", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_69() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_69", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_70() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_70", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_71() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_71", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property StockIcon_9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StockIcon_9", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property T_AppDataFolder() As String
            Get
                Return ResourceManager.GetString("T_AppDataFolder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_AppNameLong() As String
            Get
                Return ResourceManager.GetString("T_AppNameLong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_AppNameShort() As String
            Get
                Return ResourceManager.GetString("T_AppNameShort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_AssetNameAreas() As String
            Get
                Return ResourceManager.GetString("T_AssetNameAreas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_AssetNameContexts() As String
            Get
                Return ResourceManager.GetString("T_AssetNameContexts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_AssetNameInTray() As String
            Get
                Return ResourceManager.GetString("T_AssetNameInTray", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_AssetNameMe() As String
            Get
                Return ResourceManager.GetString("T_AssetNameMe", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_AssetNameMyName() As String
            Get
                Return ResourceManager.GetString("T_AssetNameMyName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_AssetNameResources() As String
            Get
                Return ResourceManager.GetString("T_AssetNameResources", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAboutCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnAboutCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAboutImage() As String
            Get
                Return ResourceManager.GetString("T_BtnAboutImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAboutInfoCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnAboutInfoCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAboutInfoImage() As String
            Get
                Return ResourceManager.GetString("T_BtnAboutInfoImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAboutInfoTip() As String
            Get
                Return ResourceManager.GetString("T_BtnAboutInfoTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAboutTip() As String
            Get
                Return ResourceManager.GetString("T_BtnAboutTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityActionCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityActionCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityActionImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityActionImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityActionTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityActionTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityAddCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityAddCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityAddImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityAddImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityBlockCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityBlockCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityBlockImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityBlockImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityBlockTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityBlockTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityCancelCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityCancelCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityCommittedCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityCommittedCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityCommittedImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityCommittedImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityCommittedTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityCommittedTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityDeadlineCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityDeadlineCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityDeadlineImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityDeadlineImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityDeadlineTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityDeadlineTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityEditCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityEditCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityEditImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityEditImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityEditTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityEditTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityFinishCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityFinishCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityFinishImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityFinishImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityFinishTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityFinishTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityInsertCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityInsertCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityInsertImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityInsertImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityInsertTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityInsertTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityProjectCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityProjectCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityProjectImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityProjectImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivityProjectTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivityProjectTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivitySomedayCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivitySomedayCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivitySomedayImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivitySomedayImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivitySomedayTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivitySomedayTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivitySubprojectCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnActivitySubprojectCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivitySubprojectImage() As String
            Get
                Return ResourceManager.GetString("T_BtnActivitySubprojectImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivitySubprojectTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivitySubprojectTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnActivtyAddTip() As String
            Get
                Return ResourceManager.GetString("T_BtnActivtyAddTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAddMarkersCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnAddMarkersCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAddMarkersImage() As String
            Get
                Return ResourceManager.GetString("T_BtnAddMarkersImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnAddMarkersTip() As String
            Get
                Return ResourceManager.GetString("T_BtnAddMarkersTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureAreasCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureAreasCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureAreasImage() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureAreasImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureAreasTip() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureAreasTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureContextsCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureContextsCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureContextsImage() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureContextsImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureContextsTip() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureContextsTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureOptionsCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureOptionsCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureOptionsImage() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureOptionsImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureOptionsTip() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureOptionsTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureResourcesCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureResourcesCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureResourcesImage() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureResourcesImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnConfigureResourcesTip() As String
            Get
                Return ResourceManager.GetString("T_BtnConfigureResourcesTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnContinueCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnContinueCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnContinueTip() As String
            Get
                Return ResourceManager.GetString("T_BtnContinueTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnDebugImage() As String
            Get
                Return ResourceManager.GetString("T_BtnDebugImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnEnterCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnEnterCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnEnterTip() As String
            Get
                Return ResourceManager.GetString("T_BtnEnterTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnHelpCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnHelpCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnHelpFileCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnHelpFileCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnHelpFileImage() As String
            Get
                Return ResourceManager.GetString("T_BtnHelpFileImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnHelpFileTip() As String
            Get
                Return ResourceManager.GetString("T_BtnHelpFileTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnHelpImage() As String
            Get
                Return ResourceManager.GetString("T_BtnHelpImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnHelpTip() As String
            Get
                Return ResourceManager.GetString("T_BtnHelpTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnOKCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnOKCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnOKTip() As String
            Get
                Return ResourceManager.GetString("T_BtnOKTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnPurchaseCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnPurchaseCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnPurchaseImage() As String
            Get
                Return ResourceManager.GetString("T_BtnPurchaseImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnPurchaseTip() As String
            Get
                Return ResourceManager.GetString("T_BtnPurchaseTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryEditCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryEditCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryEditImage() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryEditImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryEditTip() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryEditTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryInsertCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryInsertCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryInsertImage() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryInsertImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryInsertTip() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryInsertTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryPublishCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryPublishCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryPublishImage() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryPublishImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryPublishTip() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryPublishTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshAllCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshAllCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshAllImage() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshAllImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshAllTip() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshAllTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshImage() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshSelectedCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshSelectedCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshSelectedImage() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshSelectedImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshSelectedTip() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshSelectedTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshTip() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshWithCachesCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshWithCachesCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshWithCachesImage() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshWithCachesImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnQueryRefreshWithCachesTip() As String
            Get
                Return ResourceManager.GetString("T_BtnQueryRefreshWithCachesTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnReleaseNotesCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnReleaseNotesCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnReleaseNotesImage() As String
            Get
                Return ResourceManager.GetString("T_BtnReleaseNotesImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnReleaseNotesTip() As String
            Get
                Return ResourceManager.GetString("T_BtnReleaseNotesTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnSupportCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnSupportCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnSupportImage() As String
            Get
                Return ResourceManager.GetString("T_BtnSupportImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnSupportTip() As String
            Get
                Return ResourceManager.GetString("T_BtnSupportTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnSystemInfoCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnSystemInfoCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnSystemInfoImage() As String
            Get
                Return ResourceManager.GetString("T_BtnSystemInfoImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnSystemInfoTip() As String
            Get
                Return ResourceManager.GetString("T_BtnSystemInfoTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnTutorialsCaption() As String
            Get
                Return ResourceManager.GetString("T_BtnTutorialsCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnTutorialsImage() As String
            Get
                Return ResourceManager.GetString("T_BtnTutorialsImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_BtnTutorialsTip() As String
            Get
                Return ResourceManager.GetString("T_BtnTutorialsTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_CboDestinationCaption() As String
            Get
                Return ResourceManager.GetString("T_CboDestinationCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_CboDestinationImage() As String
            Get
                Return ResourceManager.GetString("T_CboDestinationImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_CboDestinationTip() As String
            Get
                Return ResourceManager.GetString("T_CboDestinationTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ChkIsSharedMapCaption() As String
            Get
                Return ResourceManager.GetString("T_ChkIsSharedMapCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ChkIsSharedMapImage() As String
            Get
                Return ResourceManager.GetString("T_ChkIsSharedMapImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ChkIsSharedMapTip() As String
            Get
                Return ResourceManager.GetString("T_ChkIsSharedMapTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ChkScanJournalsCaption() As String
            Get
                Return ResourceManager.GetString("T_ChkScanJournalsCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ChkScanJournalsImage() As String
            Get
                Return ResourceManager.GetString("T_ChkScanJournalsImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ChkScanJournalsTip() As String
            Get
                Return ResourceManager.GetString("T_ChkScanJournalsTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ChkShowSplashCaption() As String
            Get
                Return ResourceManager.GetString("T_ChkShowSplashCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ChkShowSplashTip() As String
            Get
                Return ResourceManager.GetString("T_ChkShowSplashTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatCustomIcon() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatCustomIcon", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatFillColour() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatFillColour", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatFontColour() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatFontColour", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatHyperlink() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatHyperlink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatNone() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatPriority() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatPriority", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatProgress() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatResource() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatResource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatStockIcon() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatStockIcon", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetFormatTextLabel() As String
            Get
                Return ResourceManager.GetString("T_colAssetFormatTextLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetGroup() As String
            Get
                Return ResourceManager.GetString("T_colAssetGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetGroupNone() As String
            Get
                Return ResourceManager.GetString("T_colAssetGroupNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetInheritable0() As String
            Get
                Return ResourceManager.GetString("T_colAssetInheritable0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetInheritable1() As String
            Get
                Return ResourceManager.GetString("T_colAssetInheritable1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetName() As String
            Get
                Return ResourceManager.GetString("T_colAssetName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetNameNone() As String
            Get
                Return ResourceManager.GetString("T_colAssetNameNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRaw0() As String
            Get
                Return ResourceManager.GetString("T_colAssetRaw0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRaw1() As String
            Get
                Return ResourceManager.GetString("T_colAssetRaw1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRawNone() As String
            Get
                Return ResourceManager.GetString("T_colAssetRawNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRoleActivityManager() As String
            Get
                Return ResourceManager.GetString("T_colAssetRoleActivityManager", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRoleActivityOwner() As String
            Get
                Return ResourceManager.GetString("T_colAssetRoleActivityOwner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRoleActivityPartner() As String
            Get
                Return ResourceManager.GetString("T_colAssetRoleActivityPartner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRoleActivityProvider() As String
            Get
                Return ResourceManager.GetString("T_colAssetRoleActivityProvider", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRoleDefault() As String
            Get
                Return ResourceManager.GetString("T_colAssetRoleDefault", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetRoleNone() As String
            Get
                Return ResourceManager.GetString("T_colAssetRoleNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetTypeContact() As String
            Get
                Return ResourceManager.GetString("T_colAssetTypeContact", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetTypeHyperlink() As String
            Get
                Return ResourceManager.GetString("T_colAssetTypeHyperlink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetTypeNone() As String
            Get
                Return ResourceManager.GetString("T_colAssetTypeNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetTypeQuery() As String
            Get
                Return ResourceManager.GetString("T_colAssetTypeQuery", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetTypeTag() As String
            Get
                Return ResourceManager.GetString("T_colAssetTypeTag", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetValue() As String
            Get
                Return ResourceManager.GetString("T_colAssetValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colAssetValueNone() As String
            Get
                Return ResourceManager.GetString("T_colAssetValueNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colCommitted0() As String
            Get
                Return ResourceManager.GetString("T_colCommitted0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colCommitted1() As String
            Get
                Return ResourceManager.GetString("T_colCommitted1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colCommittedDefault() As String
            Get
                Return ResourceManager.GetString("T_colCommittedDefault", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colCommittedNone() As String
            Get
                Return ResourceManager.GetString("T_colCommittedNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colCommittedRaw0() As String
            Get
                Return ResourceManager.GetString("T_colCommittedRaw0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colCommittedRaw1() As String
            Get
                Return ResourceManager.GetString("T_colCommittedRaw1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colCommittedRawNone() As String
            Get
                Return ResourceManager.GetString("T_colCommittedRawNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colDeadline0() As String
            Get
                Return ResourceManager.GetString("T_colDeadline0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colDeadline1() As String
            Get
                Return ResourceManager.GetString("T_colDeadline1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colDTEnd0() As String
            Get
                Return ResourceManager.GetString("T_colDTEnd0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colDTEnd1() As String
            Get
                Return ResourceManager.GetString("T_colDTEnd1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colDTStart0() As String
            Get
                Return ResourceManager.GetString("T_colDTStart0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colDTStart1() As String
            Get
                Return ResourceManager.GetString("T_colDTStart1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colFilename() As String
            Get
                Return ResourceManager.GetString("T_colFilename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colFilenameNone() As String
            Get
                Return ResourceManager.GetString("T_colFilenameNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colFilePathNone() As String
            Get
                Return ResourceManager.GetString("T_colFilePathNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colFileTypeLocalDirectory() As String
            Get
                Return ResourceManager.GetString("T_colFileTypeLocalDirectory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colFileTypeLocalMap() As String
            Get
                Return ResourceManager.GetString("T_colFileTypeLocalMap", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colFileTypeNone() As String
            Get
                Return ResourceManager.GetString("T_colFileTypeNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colGroupAssetName() As String
            Get
                Return ResourceManager.GetString("T_colGroupAssetName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colNextAction0() As String
            Get
                Return ResourceManager.GetString("T_colNextAction0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colNextAction1() As String
            Get
                Return ResourceManager.GetString("T_colNextAction1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colPercent() As String
            Get
                Return ResourceManager.GetString("T_colPercent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colPercentNone() As String
            Get
                Return ResourceManager.GetString("T_colPercentNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colPriority() As String
            Get
                Return ResourceManager.GetString("T_colPriority", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colPriorityNone() As String
            Get
                Return ResourceManager.GetString("T_colPriorityNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colPriorityRaw() As String
            Get
                Return ResourceManager.GetString("T_colPriorityRaw", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colPriorityRawNone() As String
            Get
                Return ResourceManager.GetString("T_colPriorityRawNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colProjectNone() As String
            Get
                Return ResourceManager.GetString("T_colProjectNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colProjTypeAction() As String
            Get
                Return ResourceManager.GetString("T_colProjTypeAction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colProjTypeJournal() As String
            Get
                Return ResourceManager.GetString("T_colProjTypeJournal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colProjTypeProject() As String
            Get
                Return ResourceManager.GetString("T_colProjTypeProject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colProjTypeResult() As String
            Get
                Return ResourceManager.GetString("T_colProjTypeResult", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colProjTypeSubproject() As String
            Get
                Return ResourceManager.GetString("T_colProjTypeSubproject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colReadOnly0() As String
            Get
                Return ResourceManager.GetString("T_colReadOnly0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colReadOnly1() As String
            Get
                Return ResourceManager.GetString("T_colReadOnly1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ColRootDescription() As String
            Get
                Return ResourceManager.GetString("T_ColRootDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ColRootSummary() As String
            Get
                Return ResourceManager.GetString("T_ColRootSummary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ColRootXDescription() As String
            Get
                Return ResourceManager.GetString("T_ColRootXDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colRT0() As String
            Get
                Return ResourceManager.GetString("T_colRT0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colRTInterval1() As String
            Get
                Return ResourceManager.GetString("T_colRTInterval1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colRTPeriod1() As String
            Get
                Return ResourceManager.GetString("T_colRTPeriod1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colSubprojectNone() As String
            Get
                Return ResourceManager.GetString("T_colSubprojectNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colSummary() As String
            Get
                Return ResourceManager.GetString("T_colSummary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_colSummaryNone() As String
            Get
                Return ResourceManager.GetString("T_colSummaryNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Copyright() As String
            Get
                Return ResourceManager.GetString("T_Copyright", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_DashDestinationMap() As String
            Get
                Return ResourceManager.GetString("T_DashDestinationMap", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_DashDestinationMapNoRoot() As String
            Get
                Return ResourceManager.GetString("T_DashDestinationMapNoRoot", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_DashDestinationNone() As String
            Get
                Return ResourceManager.GetString("T_DashDestinationNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_DashDestinationTaskpane() As String
            Get
                Return ResourceManager.GetString("T_DashDestinationTaskpane", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_EditorPaneImage() As String
            Get
                Return ResourceManager.GetString("T_EditorPaneImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_EditorPaneTab() As String
            Get
                Return ResourceManager.GetString("T_EditorPaneTab", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ErrorAssetDictionary() As String
            Get
                Return ResourceManager.GetString("T_ErrorAssetDictionary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpActivityCaption() As String
            Get
                Return ResourceManager.GetString("T_GrpActivityCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpActivityImage() As String
            Get
                Return ResourceManager.GetString("T_GrpActivityImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpAppConfigCaption() As String
            Get
                Return ResourceManager.GetString("T_GrpAppConfigCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpAppConfigImage() As String
            Get
                Return ResourceManager.GetString("T_GrpAppConfigImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpHelpCaption() As String
            Get
                Return ResourceManager.GetString("T_GrpHelpCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpHelpImage() As String
            Get
                Return ResourceManager.GetString("T_GrpHelpImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpMapConfigCaption() As String
            Get
                Return ResourceManager.GetString("T_GrpMapConfigCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpMapConfigImage() As String
            Get
                Return ResourceManager.GetString("T_GrpMapConfigImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpQueryCaption() As String
            Get
                Return ResourceManager.GetString("T_GrpQueryCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_GrpQueryImage() As String
            Get
                Return ResourceManager.GetString("T_GrpQueryImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconBlockingSig() As String
            Get
                Return ResourceManager.GetString("T_IconBlockingSig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconCommittedSig() As String
            Get
                Return ResourceManager.GetString("T_IconCommittedSig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconDeadlineSig() As String
            Get
                Return ResourceManager.GetString("T_IconDeadlineSig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconExcludedCaption() As String
            Get
                Return ResourceManager.GetString("T_IconExcludedCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconProjectFile() As String
            Get
                Return ResourceManager.GetString("T_IconProjectFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconProjectSig() As String
            Get
                Return ResourceManager.GetString("T_IconProjectSig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconSomedaySig() As String
            Get
                Return ResourceManager.GetString("T_IconSomedaySig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconSubprojectFile() As String
            Get
                Return ResourceManager.GetString("T_IconSubprojectFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_IconSubprojectSig() As String
            Get
                Return ResourceManager.GetString("T_IconSubprojectSig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_ImageNone() As String
            Get
                Return ResourceManager.GetString("T_ImageNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_LicenseInvalid() As String
            Get
                Return ResourceManager.GetString("T_LicenseInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_LicenseKeyMissing() As String
            Get
                Return ResourceManager.GetString("T_LicenseKeyMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_LicenseTip() As String
            Get
                Return ResourceManager.GetString("T_LicenseTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_LicenseTrialExpired() As String
            Get
                Return ResourceManager.GetString("T_LicenseTrialExpired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_LicenseTrialExpiringNow() As String
            Get
                Return ResourceManager.GetString("T_LicenseTrialExpiringNow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_LicenseTrialIsExpiring() As String
            Get
                Return ResourceManager.GetString("T_LicenseTrialIsExpiring", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_LicenseValid() As String
            Get
                Return ResourceManager.GetString("T_LicenseValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuActivityEditCaption() As String
            Get
                Return ResourceManager.GetString("T_MenuActivityEditCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuActivityEditImage() As String
            Get
                Return ResourceManager.GetString("T_MenuActivityEditImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuActivityEditTip() As String
            Get
                Return ResourceManager.GetString("T_MenuActivityEditTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuActivityFinishCaption() As String
            Get
                Return ResourceManager.GetString("T_MenuActivityFinishCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuActivityFinishImage() As String
            Get
                Return ResourceManager.GetString("T_MenuActivityFinishImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuActivityFinishTip() As String
            Get
                Return ResourceManager.GetString("T_MenuActivityFinishTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuQueryEditCaption() As String
            Get
                Return ResourceManager.GetString("T_MenuQueryEditCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuQueryEditImage() As String
            Get
                Return ResourceManager.GetString("T_MenuQueryEditImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_MenuQueryEditTip() As String
            Get
                Return ResourceManager.GetString("T_MenuQueryEditTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_PUI_Err_Fail() As String
            Get
                Return ResourceManager.GetString("T_PUI_Err_Fail", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_PUI_Err_Incomplete() As String
            Get
                Return ResourceManager.GetString("T_PUI_Err_Incomplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_All() As String
            Get
                Return ResourceManager.GetString("T_Q_All", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_Format() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_Format", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_Group() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_Group", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_ID() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_ID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_Inheritable() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_Inheritable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_Name() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_Raw() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_Raw", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_Role() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_Role", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_Type() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_Type", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_ast_Value() As String
            Get
                Return ResourceManager.GetString("T_Q_ast_Value", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_sd_DocType() As String
            Get
                Return ResourceManager.GetString("T_Q_sd_DocType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_sd_FilePath() As String
            Get
                Return ResourceManager.GetString("T_Q_sd_FilePath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_sd_ID() As String
            Get
                Return ResourceManager.GetString("T_Q_sd_ID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_sd_Name() As String
            Get
                Return ResourceManager.GetString("T_Q_sd_Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Committed() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Committed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_CommittedRaw() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_CommittedRaw", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Deadline() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Deadline", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Description() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Description", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_DTEnd() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_DTEnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_DTEndRaw() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_DTEndRaw", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_DTStart() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_DTStart", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_DTStartRaw() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_DTStartRaw", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Guid() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Guid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_NextAction() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_NextAction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Percent() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Percent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_PK() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_PK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Priority() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Priority", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_PriorityRaw() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_PriorityRaw", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Project() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Project", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_ReadOnly() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_ReadOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_RTInterval() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_RTInterval", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_RTPeriod() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_RTPeriod", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Subproject() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Subproject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Summary() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Summary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_Type() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_Type", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Q_vco_XDescription() As String
            Get
                Return ResourceManager.GetString("T_Q_vco_XDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_Active() As String
            Get
                Return ResourceManager.GetString("T_QBT_Active", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_AdvSQL() As String
            Get
                Return ResourceManager.GetString("T_QBT_AdvSQL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_ClearCaption() As String
            Get
                Return ResourceManager.GetString("T_QBT_ClearCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_ClearImage() As String
            Get
                Return ResourceManager.GetString("T_QBT_ClearImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_ClearTip() As String
            Get
                Return ResourceManager.GetString("T_QBT_ClearTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_CopyCaption() As String
            Get
                Return ResourceManager.GetString("T_QBT_CopyCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_CopyImage() As String
            Get
                Return ResourceManager.GetString("T_QBT_CopyImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_CopyTip() As String
            Get
                Return ResourceManager.GetString("T_QBT_CopyTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_Description() As String
            Get
                Return ResourceManager.GetString("T_QBT_Description", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_EdiPropertiesCaption() As String
            Get
                Return ResourceManager.GetString("T_QBT_EdiPropertiesCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_EditQueryCaption() As String
            Get
                Return ResourceManager.GetString("T_QBT_EditQueryCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_EditQueryImage() As String
            Get
                Return ResourceManager.GetString("T_QBT_EditQueryImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_EditQueryTip() As String
            Get
                Return ResourceManager.GetString("T_QBT_EditQueryTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_FromClause() As String
            Get
                Return ResourceManager.GetString("T_QBT_FromClause", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_Icon() As String
            Get
                Return ResourceManager.GetString("T_QBT_Icon", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_OrderbyClause() As String
            Get
                Return ResourceManager.GetString("T_QBT_OrderbyClause", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_PackUnpackCaption() As String
            Get
                Return ResourceManager.GetString("T_QBT_PackUnpackCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_PackUnpackImage() As String
            Get
                Return ResourceManager.GetString("T_QBT_PackUnpackImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_PackUnpackTip() As String
            Get
                Return ResourceManager.GetString("T_QBT_PackUnpackTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_PasteCaption() As String
            Get
                Return ResourceManager.GetString("T_QBT_PasteCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_PasteImage() As String
            Get
                Return ResourceManager.GetString("T_QBT_PasteImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_PasteTip() As String
            Get
                Return ResourceManager.GetString("T_QBT_PasteTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_QueryEnd() As String
            Get
                Return ResourceManager.GetString("T_QBT_QueryEnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_QueryStart() As String
            Get
                Return ResourceManager.GetString("T_QBT_QueryStart", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_Refresh() As String
            Get
                Return ResourceManager.GetString("T_QBT_Refresh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_SelectClause() As String
            Get
                Return ResourceManager.GetString("T_QBT_SelectClause", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_TestTip() As String
            Get
                Return ResourceManager.GetString("T_QBT_TestTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_Tip() As String
            Get
                Return ResourceManager.GetString("T_QBT_Tip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_Title() As String
            Get
                Return ResourceManager.GetString("T_QBT_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_QBT_WhereClause() As String
            Get
                Return ResourceManager.GetString("T_QBT_WhereClause", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalDaysFromDue() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalDaysFromDue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalDaysFromFinish() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalDaysFromFinish", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalHoursFromDue() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalHoursFromDue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalHoursFromFinish() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalHoursFromFinish", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalMonthsFromDue() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalMonthsFromDue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalMonthsFromFinish() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalMonthsFromFinish", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalNone() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalQuartersFromDue() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalQuartersFromDue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalQuartersFromFinish() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalQuartersFromFinish", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalWeeksFromDue() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalWeeksFromDue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalWeeksFromFinish() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalWeeksFromFinish", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalYearsFromDue() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalYearsFromDue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RecurringTaskIntervalYearsFromFinish() As String
            Get
                Return ResourceManager.GetString("T_RecurringTaskIntervalYearsFromFinish", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_RegKeyOptions() As String
            Get
                Return ResourceManager.GetString("T_RegKeyOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_SplashBody() As String
            Get
                Return ResourceManager.GetString("T_SplashBody", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_SplashCaption() As String
            Get
                Return ResourceManager.GetString("T_SplashCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_SplashCopy() As String
            Get
                Return ResourceManager.GetString("T_SplashCopy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_SplashLicense() As String
            Get
                Return ResourceManager.GetString("T_SplashLicense", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_SplashTitle() As String
            Get
                Return ResourceManager.GetString("T_SplashTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_SplashVersion() As String
            Get
                Return ResourceManager.GetString("T_SplashVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_SQLiteInfo() As String
            Get
                Return ResourceManager.GetString("T_SQLiteInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset0Days() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset0Days", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset1Day() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset1Day", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset1Month() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset1Month", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset1Week() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset1Week", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset2Days() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset2Days", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset2Months() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset2Months", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset2Weeks() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset2Weeks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset3Months() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset3Months", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePreset4Days() As String
            Get
                Return ResourceManager.GetString("T_StartDatePreset4Days", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_StartDatePresetNone() As String
            Get
                Return ResourceManager.GetString("T_StartDatePresetNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TabCaption() As String
            Get
                Return ResourceManager.GetString("T_TabCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TestQueryError() As String
            Get
                Return ResourceManager.GetString("T_TestQueryError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TestQueryResults() As String
            Get
                Return ResourceManager.GetString("T_TestQueryResults", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_Treeview_Topic_Tip() As String
            Get
                Return ResourceManager.GetString("T_Treeview_Topic_Tip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconAction() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconAction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconCommitted0() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconCommitted0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconCommitted1() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconCommitted1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconContactAsset() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconContactAsset", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconDate() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconDeadline() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconDeadline", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconExcluded() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconExcluded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconFillColour() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconFillColour", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconFontColour() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconFontColour", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconHyperlinkAsset() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconHyperlinkAsset", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconIcon() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconIcon", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconInheritable0() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconInheritable0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconInheritable1() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconInheritable1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconJournal() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconJournal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconLocalDirectory() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconLocalDirectory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconLocalMap() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconLocalMap", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconNextAction() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconNextAction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconNone() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconNoValue() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconNoValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconPriority() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconPriority", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconProject() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconProject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconQuery() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconQuery", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconRaw0() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconRaw0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconRaw1() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconRaw1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconReadOnly() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconReadOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconSourceDoc() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconSourceDoc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconSubproject() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconSubproject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconTagAsset() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconTagAsset", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_TreeviewIconTextLabel() As String
            Get
                Return ResourceManager.GetString("T_TreeviewIconTextLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_UntitledVCO() As String
            Get
                Return ResourceManager.GetString("T_UntitledVCO", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorHelpFile() As String
            Get
                Return ResourceManager.GetString("T_VendorHelpFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorHelpPage_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorHelpPage_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorHelpPage_HC() As String
            Get
                Return ResourceManager.GetString("T_VendorHelpPage_HC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorHelpPage_OLY() As String
            Get
                Return ResourceManager.GetString("T_VendorHelpPage_OLY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorHomePage_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorHomePage_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorHomePage_HC() As String
            Get
                Return ResourceManager.GetString("T_VendorHomePage_HC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorHomePage_OLY() As String
            Get
                Return ResourceManager.GetString("T_VendorHomePage_OLY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorPurchaseFile_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorPurchaseFile_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorPurchasePage_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorPurchasePage_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorPurchasePage_HC() As String
            Get
                Return ResourceManager.GetString("T_VendorPurchasePage_HC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorPurchasePage_OLY() As String
            Get
                Return ResourceManager.GetString("T_VendorPurchasePage_OLY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorReleaseNotesFile() As String
            Get
                Return ResourceManager.GetString("T_VendorReleaseNotesFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorReleaseNotesPage_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorReleaseNotesPage_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorReleaseNotesPage_HC() As String
            Get
                Return ResourceManager.GetString("T_VendorReleaseNotesPage_HC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorReleaseNotesPage_OLY() As String
            Get
                Return ResourceManager.GetString("T_VendorReleaseNotesPage_OLY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorSupportFile_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorSupportFile_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorSupportPage_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorSupportPage_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorSupportPage_HC() As String
            Get
                Return ResourceManager.GetString("T_VendorSupportPage_HC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorSupportPage_OLY() As String
            Get
                Return ResourceManager.GetString("T_VendorSupportPage_OLY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorTutorialsFile() As String
            Get
                Return ResourceManager.GetString("T_VendorTutorialsFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorTutorialsPage_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorTutorialsPage_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorTutorialsPage_HC() As String
            Get
                Return ResourceManager.GetString("T_VendorTutorialsPage_HC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorTutorialsPage_OLY() As String
            Get
                Return ResourceManager.GetString("T_VendorTutorialsPage_OLY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorUpdatePage_GYR() As String
            Get
                Return ResourceManager.GetString("T_VendorUpdatePage_GYR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorUpdatePage_HC() As String
            Get
                Return ResourceManager.GetString("T_VendorUpdatePage_HC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property T_VendorUpdatePage_OLY() As String
            Get
                Return ResourceManager.GetString("T_VendorUpdatePage_OLY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property tagasset() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tagasset", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_0", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskCompleteIcon_8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskCompleteIcon_8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TaskPriorityIcon_9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskPriorityIcon_9", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property tasktype() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tasktype", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property tasktype2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tasktype2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property topic_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("topic_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property topic2_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("topic2_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
