Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "Funktion zum automatischen Speichern von My.Settings"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property WindowPos() As Global.System.Drawing.Point
            Get
                Return CType(Me("WindowPos"),Global.System.Drawing.Point)
            End Get
            Set
                Me("WindowPos") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LastUsedAddr() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("LastUsedAddr"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("LastUsedAddr") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property DiscoverDialogPos() As Global.System.Drawing.Point
            Get
                Return CType(Me("DiscoverDialogPos"),Global.System.Drawing.Point)
            End Get
            Set
                Me("DiscoverDialogPos") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property DiscoverDialogSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("DiscoverDialogSize"),Global.System.Drawing.Size)
            End Get
            Set
                Me("DiscoverDialogSize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property AddressDialogPos() As Global.System.Drawing.Point
            Get
                Return CType(Me("AddressDialogPos"),Global.System.Drawing.Point)
            End Get
            Set
                Me("AddressDialogPos") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Details")>  _
        Public Property DiscoverDialogViewMode() As Global.System.Windows.Forms.View
            Get
                Return CType(Me("DiscoverDialogViewMode"),Global.System.Windows.Forms.View)
            End Get
            Set
                Me("DiscoverDialogViewMode") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property DiscoverDialogHeaderWidths() As Global.System.Collections.ArrayList
            Get
                Return CType(Me("DiscoverDialogHeaderWidths"),Global.System.Collections.ArrayList)
            End Get
            Set
                Me("DiscoverDialogHeaderWidths") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Large")>  _
        Public Property DisplayStyle() As Global.EvriVia.PrisaTec.S320DisplayStyle
            Get
                Return CType(Me("DisplayStyle"),Global.EvriVia.PrisaTec.S320DisplayStyle)
            End Get
            Set
                Me("DisplayStyle") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ShowButtons() As Boolean
            Get
                Return CType(Me("ShowButtons"),Boolean)
            End Get
            Set
                Me("ShowButtons") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.EvriVia.rd320.Forms.My.MySettings
            Get
                Return Global.EvriVia.rd320.Forms.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
