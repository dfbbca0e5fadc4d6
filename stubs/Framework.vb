' Stand-in for ArcObjects' desktop framework (ArcMap's running-application table), not ArcMap itself.
' ArcMap is a host program: this stands for one running ArcMap application with its focus map.
Namespace ESRI.ArcGIS.Framework

    Public Interface IApplication
        ReadOnly Property Name() As String
        ReadOnly Property FocusMap() As ESRI.ArcGIS.Carto.IMap
    End Interface

    ''' <summary>
    ''' The stand-in ArcMap application.
    ''' </summary>
    Public Class ArcMapApplication
        Implements IApplication

        Private ReadOnly MapValue As New ESRI.ArcGIS.Carto.Map

        Public ReadOnly Property Name() As String Implements IApplication.Name
            Get
                Return "ArcMap"
            End Get
        End Property

        Public ReadOnly Property FocusMap() As ESRI.ArcGIS.Carto.IMap Implements IApplication.FocusMap
            Get
                Return MapValue
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The table of running ArcGIS applications.
    ''' </summary>
    Public Class AppROT
        Private Shared ReadOnly Running As New List(Of IApplication) From {New ArcMapApplication}

        Public ReadOnly Property Count() As Integer
            Get
                Return Running.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As IApplication
            Get
                Return Running(index)
            End Get
        End Property
    End Class
End Namespace
