' Wires drag-and-drop onto an ArcObjects map control so that dropped map documents are opened and
' other dropped files or names become layers. The constructor stores the control and its map and
' turns on OLE drop. The OnOleDrop handler then runs for the enter, over and drop actions of one
' drag, with DragDropEffect carrying the decision made on enter to the later over events. After a
' drop, the map's coordinate system is checked and a SetMapSpatialReference object is created for
' the control.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI

Public Class AxmapControlEvents
    Private WithEvents CurrentAxMapControl As AxMapControl
    Private WithEvents Map As ESRI.ArcGIS.Carto.Map

    ''' <summary>
    ''' This field is shared across the drop events of one drag: it is set on enter and reported on
    ''' every over event, so it starts as none until a drag enters.
    ''' </summary>
    Private DragDropEffect As esriControlsDragDropEffect = esriControlsDragDropEffect.esriDragDropNone


    Public Sub New(ByVal axMapControl As AxMapControl)
        CurrentAxMapControl = axMapControl
        Me.Map = DirectCast(CurrentAxMapControl.Map, ESRI.ArcGIS.Carto.Map)


        ' create drag/drop event for mapcontrol
        CurrentAxMapControl.OleDropEnabled = True

        Me.DragDropEffect = esriControlsDragDropEffect.esriDragDropNone
    End Sub

    Private Sub CurrentAxMapControl_OnOleDrop(ByVal sender As Object, ByVal e As ESRI.ArcGIS.Controls.IMapControlEvents2_OnOleDropEvent) Handles CurrentAxMapControl.OnOleDrop

        Dim data As IDataObjectHelper = DirectCast(e.dataObjectHelper, IDataObjectHelper)
        Dim action As esriControlsDropAction = e.dropAction

        ' A drag is accepted as a copy only when the data offers files or ArcObjects names. Any
        ' other enter resets the effect to none, so a refused drag never inherits the copy effect
        ' from an earlier drag.
        If action = esriControlsDropAction.esriDropActionEnter AndAlso (data.CanGetFiles() Or data.CanGetNames()) Then
            Me.DragDropEffect = esriControlsDragDropEffect.esriDragDropCopy
        ElseIf action = esriControlsDropAction.esriDropActionEnter Then
            Me.DragDropEffect = esriControlsDragDropEffect.esriDragDropNone
        End If

        If action = esriControlsDropAction.esriDropActionOver Then
            ' Set the effect parameter to the same value as DragDropEffect
            e.effect = CInt(DragDropEffect)
        End If

        If action = esriControlsDropAction.esriDropActionDrop Then
            If data.CanGetFiles() Then
                Dim files As String() = DirectCast(data.GetFiles(), String())
                ' Each dropped path is checked separately. Map documents are loaded through
                ' LoadMxFile, while other paths are wrapped in a file name object so the layer
                ' factory can work out which layers, if any, the path describes.
                For file As Integer = 0 To files.Length - 1

                    If CurrentAxMapControl.CheckMxFile(files(file)) Then

                        ' Dropped file is *.mxd
                        CurrentAxMapControl.LoadMxFile(files(file))
                    Else
                        ' Could be a folder or other file
                        Dim pfilename As IFileName = New FileNameClass()
                        pfilename.Path = files(file)
                        CreateLayer(DirectCast(pfilename, IName))
                    End If
                Next
            End If

            If data.CanGetNames() Then
                Dim enumName As IEnumName = data.GetNames()
                ' Reset puts the enumerator at its first name, and the loop reads until Next
                ' returns Nothing.
                enumName.Reset()
                Dim pName As IName = enumName.Next()
                While pName IsNot Nothing

                    CreateLayer(pName)
                    pName = enumName.Next()
                End While

            End If

            ' This runs once per drop, after all files and names have been handled, so it sees the
            ' map with every new layer.
            Galrono.Compass.Map.Arccommon.Layers.CoordinateSystem.Check(CurrentAxMapControl.Map)

            Dim spatialReferenceManager As SetMapSpatialReference = New SetMapSpatialReference(DirectCast(CurrentAxMapControl.Object, IMapControl2))
        End If

    End Sub

    ' <summary>
    ' Creates the layers described by the given name and adds them to the map control.
    ' </summary>
    ' <param name="Name">Holds a reference to the IName interface of the data to add.</param>
    Public Sub CreateLayer(ByRef Name As IName)
        ' Any exception while creating or adding layers is caught without a message, so layers
        ' added before the failure stay on the map. The Finally block puts the pointer back in
        ' every case.
        Try
            CurrentAxMapControl.MousePointer = esriControlsMousePointer.esriPointerHourglass
            ' Exposes the ILayerFactoryHelper interface
            Dim pLayerFactoryHelper As ILayerFactoryHelper = New LayerFactoryHelperClass()
            ' Exposes the IEnumLayer interface, which holds the collection of layers
            ' created from the name
            Dim enumLayer As IEnumLayer = pLayerFactoryHelper.CreateLayersFromName(Name)
            enumLayer.Reset()
            Dim layer As ILayer = enumLayer.Next()

            While layer IsNot Nothing
                CurrentAxMapControl.AddLayer(layer)
                layer = enumLayer.Next()
            End While
        Catch ex As Exception
        Finally
            CurrentAxMapControl.MousePointer = esriControlsMousePointer.esriPointerDefault
        End Try
    End Sub

End Class
