Option Strict On
Option Explicit On

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
Friend Module RM_Resources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("RM_Resources", GetType(RM_Resources).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend ReadOnly Property dd() As String
        Get
            Return ResourceManager.GetString("dd", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property de() As String
        Get
            Return ResourceManager.GetString("de", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property df() As String
        Get
            Return ResourceManager.GetString("df", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property dg() As String
        Get
            Return ResourceManager.GetString("dg", resourceCulture)
        End Get
    End Property

End Module
