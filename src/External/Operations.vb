' Exposes the map component's data-source operations to outside callers through one object with
' loosely typed parameters. Each method checks or casts its input and delegates to a helper in the
' DataSources namespace: building drag data, loading into the map, offline processing, choosing
' data sources from a dialog, folder or workspace file, spatial search and existence checks.
' Constructing an instance runs the license step, and every member is an instance method, so the
' license step comes before any operation.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.Spatial
Imports System.IO
Imports Galrono.Compass.Map.Arccommon
Imports Galrono.Compass.Map.Arccommon.Workspace

Namespace External
    ''' <summary>
    ''' An external operations model to control the map interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Operations

#Region "Constructor"

        ''' <summary>
        ''' Ensure that a esri license has been checked out
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Runs on every construction, so each new Operations instance repeats the license
            ' call.
            LicenseSingleton.LicenseApplication()
        End Sub
#End Region


        Public Function CreateCustomDragDataObject(ByVal dataSources As Object) As DataObject
            ' CType throws InvalidCastException when the argument is not a DataSourceCollection,
            ' since no type check precedes it.
            Dim list As DataSourceCollection = CType(dataSources, DataSourceCollection)
            Return Galrono.Compass.Map.ArcEngine.DataSources.DragDatasources.GetDataObjects(list)
        End Function


        Public Function Load(ByVal dataSourceObject As Object) As Boolean
            Dim success As Boolean = False

            ' Returns False without loading when no map is present or the object is not an
            ' IDataSource; otherwise the loader's own result is returned.
            If ArcMap.HasArcMap AndAlso TypeOf dataSourceObject Is Galrono.Compass.BusinessLayer.DataSources.IDataSource Then
                success = Galrono.Compass.Map.ArcEngine.DataSources.LoadDataSource.Load(DirectCast(dataSourceObject, IDataSource))
            End If

            Return success
        End Function

        ''' <summary>
        ''' ProcessDataSource
        ''' I.E Offline Data
        ''' </summary>
        ''' <param name="dataSourceObject"></param>
        ''' <param name="destinationDirectory"></param>
        ''' <param name="spatialSearch"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ProcessDataSource(ByVal dataSourceObject As Object, _
                                   ByVal destinationDirectory As DirectoryInfo, _
                                   ByVal spatialSearch As ISearch) As Object

            Return Galrono.Compass.Map.ArcEngine.DataSources.Offline.ProcessDataSource(dataSourceObject, destinationDirectory, spatialSearch)
        End Function

        ''' <summary>
        ''' Select a list of data sources
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SelectDataSources() As List(Of Object)
            Dim dataSources As DataSourceCollection = Nothing
            Dim collection As New List(Of Object)
            ' With no map the list comes back empty rather than Nothing, so callers can iterate it
            ' without a null check.
            If ArcMap.HasArcMap Then
                dataSources = Galrono.Compass.Map.ArcEngine.DataSources.SelectDatasources.ShowAddLayerDialog(String.Empty)

                ' Each element is cast to IDataSource while enumerating and added to the untyped
                ' list in dialog order.
                For Each dataSet As Galrono.Compass.BusinessLayer.DataSources.IDataSource In dataSources
                    collection.Add(dataSet)
                Next
            End If

            Return collection
        End Function

        ''' <summary>
        ''' SelectDataSources
        ''' </summary>
        ''' <param name="fsinfo"></param>
        ''' <param name="getAllDatasets"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SelectDataSources(ByVal fsinfo As FileSystemInfo, Optional ByVal getAllDatasets As Boolean = True) As List(Of Object)
            Dim dataSources As DataSourceCollection = Nothing
            Dim collection As New List(Of Object)

            ' A DirectoryInfo searches the whole folder, with getAllDatasets passed through. Any
            ' other FileSystemInfo is treated as a file and used only when
            ' WorkspaceFactory.IsAccessWorkspaceFactory accepts it.
            If TypeOf fsinfo Is DirectoryInfo Then
                dataSources = Galrono.Compass.Map.ArcEngine.DataSources.SelectDatasources.SelectAllDataSources(CType(fsinfo, DirectoryInfo), getAllDatasets)
            ElseIf WorkspaceFactory.IsAccessWorkspaceFactory(CType(fsinfo, FileInfo)) Then
                dataSources = Galrono.Compass.Map.ArcEngine.DataSources.SelectDatasources.SelectGeodatabase(CType(fsinfo, FileInfo))
            End If

            ' dataSources stays Nothing when neither branch applies, which gives an empty list.
            If Not dataSources Is Nothing Then
                For Each dataSet As Galrono.Compass.BusinessLayer.DataSources.IDataSource In dataSources
                    collection.Add(dataSet)
                Next
            End If

            Return collection
        End Function

        Public Function SpatialSearch(ByVal dataSource As Galrono.Compass.BusinessLayer.DataSources.IDataSource, _
                                      ByVal search As Galrono.Compass.BusinessLayer.Spatial.Search) As Boolean
            ' Forwards to DataSources.SpatialSearch.Search, whose Catch turns failures into False
            ' rather than exceptions.
            Return Galrono.Compass.Map.ArcEngine.DataSources.SpatialSearch.Search(dataSource, search)
        End Function

        Public Function DataSourceExists(ByVal datasource As BusinessLayer.DataSources.IDataSource) As Boolean
            Return Galrono.Compass.Map.ArcEngine.DataSources.DatasetExists.Exists(datasource)
        End Function
    End Class
End Namespace
