Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto

''' <summary>
''' Base class for the tools in this assembly. It supplies the prefix for embedded resource
''' names.
''' </summary>
Public Class ArcEngine
    Inherits Tools.Zoom

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal iconBaseName As String)
        MyBase.New(iconBaseName)
    End Sub


#End Region

#Region "Properties"


    Protected Overrides ReadOnly Property ArcAssemblyName() As String
        Get
            ' The trailing dot is needed because file names are appended directly, giving e.g.
            ' "Galrono.Compass.Map.ArcEngine.Default.cur".
            Return ArcEngineRootNamespace
        End Get
    End Property

#End Region



End Class
