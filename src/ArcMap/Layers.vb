Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports Galrono.Compass.Map.Arccommon.Layers
Imports Galrono.Compass.Map.Arccommon.Workspace

Namespace Global.Galrono.Compass.Map.ArcMap.Layers
    ''' <summary>
    ''' Loads file data sources into the running ArcMap's focus map.
    ''' </summary>
    Public Class LoadFile

        Public Sub LoadCADDataset(ByVal file As FileInfo)
            RunningArcMap.FocusMap.AddLayer(Preview.CadDataset(file))
        End Sub

        Public Sub Load(ByVal file As FileInfo)
            RunningArcMap.AddLayers(Preview.PathLayers(file.FullName))
        End Sub

    End Class

    ''' <summary>
    ''' Loads folder data sources into the running ArcMap's focus map.
    ''' </summary>
    Public Class LoadDirectory

        Public Enum DatasetType
            Coverage
            Grid
            TIN
            VPF
            RPF
        End Enum

        ''' <summary>
        ''' A coverage, grid or TIN is the folder; a VPF coverage or RPF dataset is the named entry in it.
        ''' </summary>
        Public Sub Load(ByVal directory As DirectoryInfo, ByVal type As DatasetType, Optional ByVal name As String = "")
            Dim path As String = directory.FullName
            If type = DatasetType.VPF OrElse type = DatasetType.RPF Then path = System.IO.Path.Combine(path, name)
            RunningArcMap.AddLayers(Preview.PathLayers(path))
        End Sub

    End Class

    ''' <summary>
    ''' Loads geodatabase datasets into the running ArcMap's focus map.
    ''' </summary>
    Public Class LoadGeodatabase

        ''' <summary>
        ''' The connection names the geodatabase: a .gdb folder or a personal geodatabase file.
        ''' </summary>
        Public Sub LoadFileGeodatabaseDataset(ByVal connection As EsriGeodatabaseConnection, ByVal name As String, ByVal type As esriDatasetType)
            Dim workspace As IWorkspace
            If System.IO.Directory.Exists(connection.DatabaseName) Then
                workspace = New FileWorkspace().GetWorkspace(connection.DatabaseName)
            Else
                workspace = New PersonalWorkspace().GetWorkspace(connection.DatabaseName)
            End If
            RunningArcMap.FocusMap.AddLayer(Preview.DatasetLayer(workspace, name, type))
        End Sub

        Public Sub LoadSDEDataset(ByVal connection As EsriGeodatabaseConnection, ByVal name As String, ByVal type As esriDatasetType)
            Dim workspace As IWorkspace = SDEConnectionCollection.Connections.GetWorkspace(connection.ServerName, connection.InstanceName, connection.DatabaseName, connection.UserName, connection.Password, connection.Version)
            RunningArcMap.FocusMap.AddLayer(Preview.DatasetLayer(workspace, name, type))
        End Sub

    End Class

    ''' <summary>
    ''' The ArcMap application running beside the plug-in.
    ''' </summary>
    Friend Module RunningArcMap

        Public ReadOnly Property FocusMap() As IMap
            Get
                Dim running As New AppROT
                For index As Integer = 0 To running.Count - 1
                    If running(index).Name = "ArcMap" Then Return running(index).FocusMap
                Next
                Throw New InvalidOperationException("ArcMap is not running.")
            End Get
        End Property

        ''' <summary>
        ''' Adds the layers to the focus map, the first on top.
        ''' </summary>
        Public Sub AddLayers(ByVal layers As List(Of ILayer))
            Dim map As IMap = FocusMap
            For index As Integer = layers.Count - 1 To 0 Step -1
                map.AddLayer(layers(index))
            Next
        End Sub

    End Module
End Namespace
