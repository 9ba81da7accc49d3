Option Strict On
Option Explicit On


Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared m_Value As MySettings

    Private Shared m_SyncObject As Object = New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Shared ReadOnly Property Value() As MySettings
        Get
            If (m_Value Is Nothing) Then
                Global.System.Threading.Monitor.Enter(m_SyncObject)
                Try
                    If (m_Value Is Nothing) Then
                        m_Value = New MySettings()
                    End If
                Finally
                    Global.System.Threading.Monitor.Exit(m_SyncObject)
                End Try
            End If
            Return m_Value
        End Get
    End Property
End Class

<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As Settings = New Settings()

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New()
    End Sub
    
    Public Shared ReadOnly Property [Default]() As Settings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/xmldb/")>  _
    Public ReadOnly Property WSClient_xmldb_localhost_wsxmldb_endpoint() As String
        Get
            Return CType(Me("WSClient_xmldb_localhost_wsxmldb_endpoint"),String)
        End Get
    End Property
End Class

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.WSClient_xmldb.Settings
            Get
                Return Global.WSClient_xmldb.Settings.Default
            End Get
        End Property
    End Module
End Namespace
