' Keeps one shared, synchronized settings instance and, unless VBMYSETTINGSSKIP is defined, hooks
' a save to application shutdown the first time that instance is requested. The module property
' My.Settings just forwards to Default, so reaching settings through either path registers the
' handler. At shutdown the handler saves only when the application's save-on-exit option is on.
Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.14.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        ''' <summary>
        ''' Synchronized wraps the instance so its members can be used from several threads; it is
        ''' created once, when the class is first used.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "Automatic save"
        
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            ' When the save-on-exit option is off, this handler writes nothing.
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If VBMYSETTINGSSKIP Then
                Return defaultInstance
#Else
                   ' The outer check skips the lock on every read once the handler is registered.
                   ' The inner check stops a thread that waited on the lock from adding a second
                   ' handler, which would save twice at shutdown.
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
                    Return defaultInstance
#End If
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.TiltView.My.MySettings
            Get
                ' Returns Default, so handler registration happens here too.
                Return Global.TiltView.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
