Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Collections
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase


Namespace Tools.Attribute
''' <summary>
''' Shared helpers that match identify results to map layers by name.
''' </summary>
Public Class AttributeControlers

    Private Const InitialArrayCapacity As Integer = 30
    Private Const MapStringArraySize As Integer = 3
    'Compass
    Private Const FieldsTableIndex As Integer = 0
    Private Const SiteInformationIndex As Integer = 1
    Private Const ProtectedAreasOverlayIndex As Integer = 2

    Private arrMap As ArrayList
    Private empArr() As String

#Region "Methods"


#Region "Handle data"
    ''' <summary>
    ''' Check to see if the query results are valid.
    ''' </summary>
    ''' <param name="queryResults"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function AreQueryResultsValid(ByVal queryResults As ICollection(Of QueryResults)) As Boolean
        ' Only the count is checked; a Nothing collection throws NullReferenceException.
        Return Not queryResults.Count = 0
    End Function

    ''' <summary>
    ''' Find the query results that are valid
    ''' </summary>
    ''' <param name="layers"></param>
    ''' <param name="queryResults"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function AreQueryResultsValid(ByVal layers As AttributeLayers, ByVal queryResults As ICollection(Of QueryResults)) As Boolean
        ' If the site is not a valid site then don't add it.
        Return layers.Count > 0 AndAlso queryResults.Count > 0 AndAlso AttributeControlers.GetLayerResults(layers, queryResults).Count > 0
    End Function

    ''' <summary>
    ''' Get Layer Results
    ''' </summary>
    ''' <param name="layers"></param>
    ''' <param name="results"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetLayerResults(ByVal layers As AttributeLayers, ByVal results As ICollection(Of QueryResults)) As ICollection(Of QueryResults)
        ' Find the objects which match in both the layers collection and the results collection
        ' This is a join query. These join query exists only in .net 3.5 and higher.
        Return results.Where(Function(featureLayer) layers.Any(Function(layer)
                                                                   Dim layerBase As ILayer = TryCast(layer, ILayer)
                                                                   Return (Not layerBase Is Nothing AndAlso layerBase.Name = featureLayer.LayerName)
                                                               End Function)).ToList()
    End Function

    ''' <summary>
    ''' Does the layer contain compass info
    ''' </summary>
    ''' <param name="weedLayers"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ContainsCompassInfo(ByVal weedLayers As AttributeLayers) As Boolean
        Dim contains As Boolean = False

        For Each eslayer As ILayer In weedLayers
            ' Exact, case-sensitive comparison against the three names; the first match stops the
            ' loop.
            If eslayer.Name = SiteInformationInfo OrElse eslayer.Name = FieldsLayerInfo OrElse eslayer.Name = ProtectedAreasOverlayInfo Then
                contains = True
                Exit For
            End If
        Next

        Return contains
    End Function

    ''' <summary>
    ''' ReturnCompassSchemeInfo
    ''' </summary>
    ''' <param name="featureCodes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReturnCompassSchemeInfo(ByVal featureCodes As ICollection(Of QueryResults)) As List(Of String)
        ' Takes only each site result's first record, in input order.
        Return featureCodes.Where(Function(queryResult) String.Equals(queryResult.LayerName, SiteInformationInfo)).Select(Function(site) site.Records(0)).ToList()
    End Function

#End Region

#Region "Is items valid"

    ''' <summary>
    ''' Check if the datastate is the same
    ''' </summary>
    ''' <param name="map"></param>
    ''' <param name="dataState"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function IsDataStateTheSame(ByVal map As IMap, ByVal dataState As String) As Boolean
        If dataState Is Nothing Then Throw New ArgumentNullException("state")
        If map Is Nothing Then Throw New ArgumentNullException("map")
        ' Ordinal, case-sensitive comparison. A Nothing state or map throws ArgumentNullException
        ' first.
        Return map.Name.Equals(dataState)
    End Function
#End Region


    ''' <summary>
    ''' DeleteAllGraphics
    ''' </summary>
    ''' <param name="map"></param>
    ''' <remarks></remarks>
    Private Shared Sub DeleteAllGraphics(ByVal map As ESRI.ArcGIS.Carto.IMap)
        Dim graphicsContainer As IGraphicsContainer
        Dim enumerator As IGraphicsContainer
        Dim element As ESRI.ArcGIS.Carto.IElement

        graphicsContainer = TryCast(map, IGraphicsContainer)
        ' Graphics are removed before the enumeration, so the loop walks only what remains.
        graphicsContainer.DeleteAllElements()
        enumerator = graphicsContainer

        ' reset the enumerator.
        enumerator.Reset()

        'cycle through each element and assign it.
        element = enumerator.Next

        While Not element Is Nothing
            'Next Element
            element = enumerator.Next
        End While

        ' Feature selections are cleared after the graphics, so both drawn and selected features
        ' disappear.
        map.ClearSelection()

        Return
    End Sub

#End Region
End Class
End Namespace
