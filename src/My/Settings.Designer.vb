Namespace My

    'The user settings of the program (My.Settings), kept per user and saved on exit.
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property UILanguage() As Integer
            Get
                Return CType(Me("UILanguage"), Integer)
            End Get
            Set
                Me("UILanguage") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property SeparateCategories() As Boolean
            Get
                Return CType(Me("SeparateCategories"), Boolean)
            End Get
            Set
                Me("SeparateCategories") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastPathQdas() As String
            Get
                Return CType(Me("LastPathQdas"), String)
            End Get
            Set
                Me("LastPathQdas") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastPathQuindos() As String
            Get
                Return CType(Me("LastPathQuindos"), String)
            End Get
            Set
                Me("LastPathQuindos") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastPathAscii() As String
            Get
                Return CType(Me("LastPathAscii"), String)
            End Get
            Set
                Me("LastPathAscii") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastPathAsciiCfg() As String
            Get
                Return CType(Me("LastPathAsciiCfg"), String)
            End Get
            Set
                Me("LastPathAsciiCfg") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastPathExcel() As String
            Get
                Return CType(Me("LastPathExcel"), String)
            End Get
            Set
                Me("LastPathExcel") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastPathExcelCfg() As String
            Get
                Return CType(Me("LastPathExcelCfg"), String)
            End Get
            Set
                Me("LastPathExcelCfg") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property CollapsGeneralMenu() As Boolean
            Get
                Return CType(Me("CollapsGeneralMenu"), Boolean)
            End Get
            Set
                Me("CollapsGeneralMenu") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property CollapsQdasMenu() As Boolean
            Get
                Return CType(Me("CollapsQdasMenu"), Boolean)
            End Get
            Set
                Me("CollapsQdasMenu") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property CollapsPcdMenu() As Boolean
            Get
                Return CType(Me("CollapsPcdMenu"), Boolean)
            End Get
            Set
                Me("CollapsPcdMenu") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property CollapsAdvancedMenu() As Boolean
            Get
                Return CType(Me("CollapsAdvancedMenu"), Boolean)
            End Get
            Set
                Me("CollapsAdvancedMenu") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property CollapsAsciiMenu() As Boolean
            Get
                Return CType(Me("CollapsAsciiMenu"), Boolean)
            End Get
            Set
                Me("CollapsAsciiMenu") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property CollapsExcelMenu() As Boolean
            Get
                Return CType(Me("CollapsExcelMenu"), Boolean)
            End Get
            Set
                Me("CollapsExcelMenu") = Value
            End Set
        End Property
    End Class
End Namespace
