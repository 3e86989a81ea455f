Option Strict On
Option Explicit On

Imports System

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Public Module ImageResources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Public Function GetResourceManager() As Global.System.Resources.ResourceManager
        If resourceMan Is Nothing Then
            resourceMan = New Global.System.Resources.ResourceManager(CallerChecker.GetString(444804996), GetType(ImageResources).Assembly)
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Returns the culture used for all resource lookups using this strongly typed resource class.
    '''</summary>
    Public Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    Public Sub SetResourceCulture(ByVal culture As Global.System.Globalization.CultureInfo)
        resourceCulture = culture
    End Sub

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource01() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444805023), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource02() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444805011), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource03() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444805048), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource04() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804935), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource05() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444807246), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource06() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804947), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource07() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804984), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource08() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804878), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource09() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804865), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource10() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804885), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource11() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804906), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource12() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804921), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Public Function GetIconResource01() As System.Drawing.Icon
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801228), resourceCulture), System.Drawing.Icon)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource13() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801216), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource14() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801243), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource15() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801262), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource16() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801273), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource17() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801164), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource18() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801155), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource19() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801175), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource20() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444804535), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource21() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801189), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource22() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801211), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    '''</summary>
    Public Function GetIconResource02() As System.Drawing.Icon
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801097), resourceCulture), System.Drawing.Icon)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource23() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801112), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource24() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801125), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource25() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801147), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource26() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801034), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource27() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801053), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource28() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801043), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource29() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801056), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource30() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801077), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource31() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801480), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource32() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801503), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource33() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801518), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource34() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801532), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource35() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801423), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource36() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801439), resourceCulture), System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Function GetBitmapResource37() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject(CallerChecker.GetString(444801453), resourceCulture), System.Drawing.Bitmap)
    End Function
End Module
