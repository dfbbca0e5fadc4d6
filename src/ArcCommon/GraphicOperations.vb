Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display

Namespace Global.Galrono.Compass.Map.Arccommon
    ''' <summary>
    ''' Operations on the tagged graphics of a map.
    ''' </summary>
    Public NotInheritable Class GraphicOperations

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Deletes the graphics tagged with the tag from the control's map.
        ''' </summary>
        Public Shared Sub DeleteGraphics(ByVal tag As String, ByVal mapControl As IMapControl2)
            DeleteGraphics(tag, mapControl.ActiveView)
        End Sub

        ''' <summary>
        ''' Deletes the elements of the view's graphics container tagged with the tag, then
        ''' redraws the graphics. Other graphics are kept.
        ''' </summary>
        Public Shared Sub DeleteGraphics(ByVal tag As String, ByVal activeView As IActiveView)
            Dim graphicsContainer As IGraphicsContainer = CType(activeView.FocusMap, IGraphicsContainer)
            Dim tagged As New List(Of IElement)

            Dim elements As IGraphicsContainer = graphicsContainer
            elements.Reset()
            Dim element As IElement = elements.Next()
            Do While element IsNot Nothing
                If IsTagged(element, tag) Then
                    tagged.Add(element)
                End If
                element = elements.Next()
            Loop

            For Each element In tagged
                graphicsContainer.DeleteElement(element)
            Next

            If tagged.Count > 0 Then
                activeView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' True when the element's name begins with the tag: a tag names a group, so
        ''' "SpatialReferenceGraphics" holds "SpatialReferenceGraphicsDigitised" and "...Bounds".
        ''' </summary>
        Public Shared Function IsTagged(ByVal element As IElement, ByVal tag As String) As Boolean
            If Not TypeOf element Is IElementProperties Then Return False
            Dim name As String = CType(element, IElementProperties).Name
            Return name IsNot Nothing AndAlso name.StartsWith(tag, StringComparison.Ordinal)
        End Function

        ''' <summary>
        ''' The symbol selected features are drawn with: a simple fill of the colour.
        ''' </summary>
        Public Shared Function SelectionSymbol(ByVal colour As IRgbColor) As ISymbol
            Dim fillSymbol As ISimpleFillSymbol = New SimpleFillSymbolClass
            fillSymbol.Color = colour
            Return CType(fillSymbol, ISymbol)
        End Function
    End Class
End Namespace
