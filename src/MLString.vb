Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Globalization
Imports System.Threading
Imports System.Resources
Imports Galrono.Compass.Map.ArcCommon
Imports Galrono.Compass.Map.ArcMap

Module MLString

    ' ========================================
    ' = Component specific mulit-lang code  =
    ' ========================================

    ' Purpose: This encapsulates the multi-lang code within
    '           a single 'bit' of code
    '
    '           Within the Namespace, global variables allows fast access
    '           to resources without specifying which file.


    Private RootNamespace As String = "Galrono.Compass.Map.ArcEngine"

    ''' <summary>
    ''' The base name is the root namespace plus ".MultiLang". Strings must be embedded in this
    ''' assembly under that name.
    ''' </summary>
    Public ResMgr As System.Resources.ResourceManager = New System.Resources.ResourceManager(Galrono.Compass.Map.ArcEngine.RootNamespace & ".MultiLang", System.Reflection.Assembly.GetExecutingAssembly())

    ' === Region: Language-specific variables for convenient access ===
    Public SupportedCultures() As String = New String() {"en", "de", "fr", "es", "en-AU", "de-DE", "zh-CHS"}


    Public Sub ml_UseCulture(ByVal ci As System.Globalization.CultureInfo)
        ' Only the UI culture changes. ResourceManager lookups on this thread follow it, while
        ' number and date formatting stay on CurrentCulture.
        Thread.CurrentThread.CurrentUICulture = ci
    End Sub
    Public Function ml_string(ByVal StringID As Integer, Optional ByVal Text As String = "") As String
        ' Resource keys are the numeric ID with a leading underscore, so ID 12 looks up "_12".
        Return (ResMgr.GetString("_" + StringID.ToString)) 
    End Function

    ''' <summary>
    ''' This uses the same underscore key scheme as ml_string.
    ''' </summary>
    Public Function ml_resource(ByVal StringID As Integer) As String
        Return (ResMgr.GetString("_" + StringID.ToString)) 
    End Function

End Module
