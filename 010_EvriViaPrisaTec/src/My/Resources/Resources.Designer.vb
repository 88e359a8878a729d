Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property large_an_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_00", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_01", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_03", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_04", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_05", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_06", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_07", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_08", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_09", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_0a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_0a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_0b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_0b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_0c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_0c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_0d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_0d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_0e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_0e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_0f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_0f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_18() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_18", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_19() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_19", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_1a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_1a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_1b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_1b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_1c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_1c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_1d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_1d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_1e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_1e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_1f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_1f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_29() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_29", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_2a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_2a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_2b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_2b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_2c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_2c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_2d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_2d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_2e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_2e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_2f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_2f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_39() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_39", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_3a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_3a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_3b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_3b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_3c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_3c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_3d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_3d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_3e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_3e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_3f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_3f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_40() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_40", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_49() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_49", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_4a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_4a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_4b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_4b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_4c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_4c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_4d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_4d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_4e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_4e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_4f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_4f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_50() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_50", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_51() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_51", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_52() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_52", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_53() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_53", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_54() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_54", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_55() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_55", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_56() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_56", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_57() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_57", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_58() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_58", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_59() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_59", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_5a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_5a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_5b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_5b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_5c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_5c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_5d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_5d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_5e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_5e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_5f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_5f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_60() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_60", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_61() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_61", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_62() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_62", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_63() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_63", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_65() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_65", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_66() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_66", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_67() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_67", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_69() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_69", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_6a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_6a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_6b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_6b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_6c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_6c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_6d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_6d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_6e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_6e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_6f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_6f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_70() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_70", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_71() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_71", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_72() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_72", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_73() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_73", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_74() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_74", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_75() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_75", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_76() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_76", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_77() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_77", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_78() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_78", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_79() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_79", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_7a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_7a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_7b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_7b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_7c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_7c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_7d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_7d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_7e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_7e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_an_7f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_an_7f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_f1_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_f1_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_f1_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_f1_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_f2_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_f2_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_f2_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_f2_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_f3_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_f3_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_f3_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_f3_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_l_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_l_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_l_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_l_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_r_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_r_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_btn_r_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_btn_r_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_bg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_bg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_dp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_dp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_ss_g() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_ss_g", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property large_sydania() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("large_sydania", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_00() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_00", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_01", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_03", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_04", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_05", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_06", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_07", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_08", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_09", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_0a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_0a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_0b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_0b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_0c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_0c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_0d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_0d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_0e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_0e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_0f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_0f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_14", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_18() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_18", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_19() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_19", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_1a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_1a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_1b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_1b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_1c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_1c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_1d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_1d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_1e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_1e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_1f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_1f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_21", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_22", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_23", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_25", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_26", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_27", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_29() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_29", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_2a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_2a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_2b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_2b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_2c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_2c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_2d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_2d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_2e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_2e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_2f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_2f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_31", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_33", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_34", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_35", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_39() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_39", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_3a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_3a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_3b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_3b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_3c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_3c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_3d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_3d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_3e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_3e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_3f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_3f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_40() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_40", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_49() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_49", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_4a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_4a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_4b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_4b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_4c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_4c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_4d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_4d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_4e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_4e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_4f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_4f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_50() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_50", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_51() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_51", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_52() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_52", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_53() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_53", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_54() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_54", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_55() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_55", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_56() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_56", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_57() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_57", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_58() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_58", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_59() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_59", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_5a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_5a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_5b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_5b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_5c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_5c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_5d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_5d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_5e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_5e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_5f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_5f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_60() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_60", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_61() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_61", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_62() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_62", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_63() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_63", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_65() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_65", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_66() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_66", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_67() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_67", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_69() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_69", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_6a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_6a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_6b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_6b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_6c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_6c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_6d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_6d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_6e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_6e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_6f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_6f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_70() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_70", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_71() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_71", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_72() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_72", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_73() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_73", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_74() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_74", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_75() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_75", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_76() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_76", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_77() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_77", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_78() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_78", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_79() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_79", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_7a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_7a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_7b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_7b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_7c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_7c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_7d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_7d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_7e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_7e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_an_7f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_an_7f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_f1_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_f1_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_f1_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_f1_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_f2_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_f2_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_f2_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_f2_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_f3_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_f3_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_f3_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_f3_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_l_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_l_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_l_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_l_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_r_normal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_r_normal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_btn_r_pressed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_btn_r_pressed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_bg() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_bg", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_d() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_d", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_dp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_dp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_ss_g() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_ss_g", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property small_sydania() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("small_sydania", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
