'------------------------------------------------------------------------------
' My.Settings of the plug-in: the user-scoped values that the commands read, with their defaults.
' Shared by both parts.
'------------------------------------------------------------------------------

Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ' Each value is set before it is saved, defaults included: Mono writes a value still at its
        ' default as an empty one, which the next load cannot read.
        Private Sub MySettings_SettingsSaving(sender As Object, e As Global.System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each p As Global.System.Configuration.SettingsProperty In Properties
                Me(p.Name) = Me(p.Name)
            Next
        End Sub

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property Scale() As Single
            Get
                Return CType(Me("Scale"), Single)
            End Get
            Set
                Me("Scale") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("KT")>
        Public Property LayerName() As String
            Get
                Return CType(Me("LayerName"), String)
            End Get
            Set
                Me("LayerName") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("KT")>
        Public Property BlockName() As String
            Get
                Return CType(Me("BlockName"), String)
            End Get
            Set
                Me("BlockName") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Coordinates")>
        Public Property TableTitle() As String
            Get
                Return CType(Me("TableTitle"), String)
            End Get
            Set
                Me("TableTitle") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("ID")>
        Public Property IdHeader() As String
            Get
                Return CType(Me("IdHeader"), String)
            End Get
            Set
                Me("IdHeader") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("X")>
        Public Property XHeader() As String
            Get
                Return CType(Me("XHeader"), String)
            End Get
            Set
                Me("XHeader") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Y")>
        Public Property YHeader() As String
            Get
                Return CType(Me("YHeader"), String)
            End Get
            Set
                Me("YHeader") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Z")>
        Public Property ZHeader() As String
            Get
                Return CType(Me("ZHeader"), String)
            End Get
            Set
                Me("ZHeader") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("KT")>
        Public Property TableStyleName() As String
            Get
                Return CType(Me("TableStyleName"), String)
            End Get
            Set
                Me("TableStyleName") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("ID,X,Y,Z")>
        Public Property TableFileColumnsOrder() As String
            Get
                Return CType(Me("TableFileColumnsOrder"), String)
            End Get
            Set
                Me("TableFileColumnsOrder") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("15,25,25,20")>
        Public Property TableColumnsWidth() As String
            Get
                Return CType(Me("TableColumnsWidth"), String)
            End Get
            Set
                Me("TableColumnsWidth") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2.5")>
        Public Property TableTextHeight() As Single
            Get
                Return CType(Me("TableTextHeight"), Single)
            End Get
            Set
                Me("TableTextHeight") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property GSI16SwapXY() As Boolean
            Get
                Return CType(Me("GSI16SwapXY"), Boolean)
            End Get
            Set
                Me("GSI16SwapXY") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute(",")>
        Public Property Delimiter() As String
            Get
                Return CType(Me("Delimiter"), String)
            End Get
            Set
                Me("Delimiter") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.PelroNor.My.MySettings
            Get
                Return Global.PelroNor.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
