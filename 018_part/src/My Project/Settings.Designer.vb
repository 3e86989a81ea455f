Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        ' SaveMySettingsOnExit of the running SingleInstanceApp decides whether the settings are saved on shutdown.
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If MyModule.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler MyModule.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("200")>
        Public Property waittime() As Integer
            Get
                Return CType(Me("waittime"), Integer)
            End Get
            Set
                Me("waittime") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property fileformat() As Integer
            Get
                Return CType(Me("fileformat"), Integer)
            End Get
            Set
                Me("fileformat") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2")>
        Public Property malglatt() As Integer
            Get
                Return CType(Me("malglatt"), Integer)
            End Get
            Set
                Me("malglatt") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("5")>
        Public Property fhrand() As Integer
            Get
                Return CType(Me("fhrand"), Integer)
            End Get
            Set
                Me("fhrand") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property datetransp() As Integer
            Get
                Return CType(Me("datetransp"), Integer)
            End Get
            Set
                Me("datetransp") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property datepos() As Integer
            Get
                Return CType(Me("datepos"), Integer)
            End Get
            Set
                Me("datepos") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property dateformat() As Integer
            Get
                Return CType(Me("dateformat"), Integer)
            End Get
            Set
                Me("dateformat") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property standardrubberq() As Integer
            Get
                Return CType(Me("standardrubberq"), Integer)
            End Get
            Set
                Me("standardrubberq") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property viewmode() As Integer
            Get
                Return CType(Me("viewmode"), Integer)
            End Get
            Set
                Me("viewmode") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property printbutton() As Integer
            Get
                Return CType(Me("printbutton"), Integer)
            End Get
            Set
                Me("printbutton") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property sprintbutton() As Integer
            Get
                Return CType(Me("sprintbutton"), Integer)
            End Get
            Set
                Me("sprintbutton") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property prevmode() As Integer
            Get
                Return CType(Me("prevmode"), Integer)
            End Get
            Set
                Me("prevmode") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property showsize() As Integer
            Get
                Return CType(Me("showsize"), Integer)
            End Get
            Set
                Me("showsize") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("75")>
        Public Property JPEGquality() As Integer
            Get
                Return CType(Me("JPEGquality"), Integer)
            End Get
            Set
                Me("JPEGquality") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("4")>
        Public Property penthi() As Integer
            Get
                Return CType(Me("penthi"), Integer)
            End Get
            Set
                Me("penthi") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property transp() As Integer
            Get
                Return CType(Me("transp"), Integer)
            End Get
            Set
                Me("transp") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property copyclipboard() As Boolean
            Get
                Return CType(Me("copyclipboard"), Boolean)
            End Get
            Set
                Me("copyclipboard") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property fhglatt() As Boolean
            Get
                Return CType(Me("fhglatt"), Boolean)
            End Get
            Set
                Me("fhglatt") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property fhvorschau() As Boolean
            Get
                Return CType(Me("fhvorschau"), Boolean)
            End Get
            Set
                Me("fhvorschau") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property fhshowrand() As Boolean
            Get
                Return CType(Me("fhshowrand"), Boolean)
            End Get
            Set
                Me("fhshowrand") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property autosave() As Boolean
            Get
                Return CType(Me("autosave"), Boolean)
            End Get
            Set
                Me("autosave") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property notask() As Boolean
            Get
                Return CType(Me("notask"), Boolean)
            End Get
            Set
                Me("notask") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property showdt() As Boolean
            Get
                Return CType(Me("showdt"), Boolean)
            End Get
            Set
                Me("showdt") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property showerror() As Boolean
            Get
                Return CType(Me("showerror"), Boolean)
            End Get
            Set
                Me("showerror") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property versionerror() As Boolean
            Get
                Return CType(Me("versionerror"), Boolean)
            End Get
            Set
                Me("versionerror") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property online() As Boolean
            Get
                Return CType(Me("online"), Boolean)
            End Get
            Set
                Me("online") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property onescreen() As Boolean
            Get
                Return CType(Me("onescreen"), Boolean)
            End Get
            Set
                Me("onescreen") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property zoomsmall() As Boolean
            Get
                Return CType(Me("zoomsmall"), Boolean)
            End Get
            Set
                Me("zoomsmall") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property showmglass() As Boolean
            Get
                Return CType(Me("showmglass"), Boolean)
            End Get
            Set
                Me("showmglass") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property strgglass() As Boolean
            Get
                Return CType(Me("strgglass"), Boolean)
            End Get
            Set
                Me("strgglass") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property firststart() As Boolean
            Get
                Return CType(Me("firststart"), Boolean)
            End Get
            Set
                Me("firststart") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property firststartmessage() As Boolean
            Get
                Return CType(Me("firststartmessage"), Boolean)
            End Get
            Set
                Me("firststartmessage") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property showrect() As Boolean
            Get
                Return CType(Me("showrect"), Boolean)
            End Get
            Set
                Me("showrect") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property autofile() As String
            Get
                Return CType(Me("autofile"), String)
            End Get
            Set
                Me("autofile") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property nomsgver() As String
            Get
                Return CType(Me("nomsgver"), String)
            End Get
            Set
                Me("nomsgver") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property varmsg() As String
            Get
                Return CType(Me("varmsg"), String)
            End Get
            Set
                Me("varmsg") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("%D")>
        Public Property standarddir() As String
            Get
                Return CType(Me("standarddir"), String)
            End Get
            Set
                Me("standarddir") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("White")>
        Public Property fhbackground() As Global.System.Drawing.Color
            Get
                Return CType(Me("fhbackground"), Global.System.Drawing.Color)
            End Get
            Set
                Me("fhbackground") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Black")>
        Public Property datecol1() As Global.System.Drawing.Color
            Get
                Return CType(Me("datecol1"), Global.System.Drawing.Color)
            End Get
            Set
                Me("datecol1") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("White")>
        Public Property datecol2() As Global.System.Drawing.Color
            Get
                Return CType(Me("datecol2"), Global.System.Drawing.Color)
            End Get
            Set
                Me("datecol2") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Red")>
        Public Property pencol() As Global.System.Drawing.Color
            Get
                Return CType(Me("pencol"), Global.System.Drawing.Color)
            End Get
            Set
                Me("pencol") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Black")>
        Public Property txtcol() As Global.System.Drawing.Color
            Get
                Return CType(Me("txtcol"), Global.System.Drawing.Color)
            End Get
            Set
                Me("txtcol") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Microsoft Sans Serif, 12pt")>
        Public Property txtfont() As Global.System.Drawing.Font
            Get
                Return CType(Me("txtfont"), Global.System.Drawing.Font)
            End Get
            Set
                Me("txtfont") = Value
            End Set
        End Property

        ' The server the data file and the update manifest come from.
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.valdedex.de")>
        Public Property updateserver() As String
            Get
                Return CType(Me("updateserver"), String)
            End Get
            Set
                Me("updateserver") = Value
            End Set
        End Property
    End Class

End Namespace
