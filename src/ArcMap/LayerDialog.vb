' Lets the user browse folders, geodatabases and .sde connection files in a modal WinForms dialog,
' and pick datasets, layer files or map documents to add to a map. Show builds the form and fills
' its list through ListLocation. ListLocation lists the places to open at a location and hands
' each opened workspace to AddDatasets, which adds that workspace's datasets. The list's items and
' the entries list are kept index for index, so a selection or double-click maps straight back to
' a DialogDataset. AddLayerDialog runs Show, turns each picked entry into layers through the
' Preview path or name functions, and adds them to a map control.
Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.Map.Arccommon.Workspace
Imports Resources = Galrono.Compass.Map.ArcEngine.My.Resources.Resources

Namespace Global.Galrono.Compass.Map.ArcMap.Dialogs
    ''' <summary>
    ''' The add-data dialog: the user picks datasets, which the caller reads back.
    ''' </summary>
    Public Class LayerDialog

        ''' <summary>
        ''' Replaced on every Show. An OK with nothing selected leaves an empty collection rather
        ''' than Nothing.
        ''' </summary>
        Private DatasetsValue As DialogDatasets

        ''' <summary>
        ''' The datasets picked in the last Show; Nothing when the dialog was cancelled.
        ''' </summary>
        Public ReadOnly Property Datasets() As DialogDatasets
            Get
                Return DatasetsValue
            End Get
        End Property

        ''' <summary>
        ''' Shows the dialog at the starting folder (else the user's documents). Folders, geodatabases and
        ''' .sde files open by double-click or by their path and Open; Add keeps the picked datasets.
        ''' </summary>
        Public Sub Show(ByVal startingLocation As String)
            ' An empty or Nothing start falls back to My Documents; GetFullPath then makes a
            ' relative start absolute against the current directory.
            If String.IsNullOrEmpty(startingLocation) Then startingLocation = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Dim location As String = IO.Path.GetFullPath(startingLocation)
            Dim entries As New List(Of DialogDataset)
            Dim form As New Form With {.Text = "Add Data", .Size = New Drawing.Size(520, 400)}
            Dim locationBox As New TextBox With {.Name = "Location", .Dock = DockStyle.Top}
            Dim list As New ListBox With {.Name = "Datasets", .SelectionMode = SelectionMode.MultiExtended, .Dock = DockStyle.Fill}
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
            Dim cancel As New Button With {.Name = "Cancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim add As New Button With {.Name = "Add", .Text = "Add", .DialogResult = DialogResult.OK}
            Dim go As New Button With {.Name = "Open", .Text = "Open"}
            buttons.Controls.AddRange(New Control() {cancel, add, go})
            ' The Fill list comes first in the collection, so the top box and bottom panel are
            ' docked before it and it takes only the space left between them.
            form.Controls.AddRange(New Control() {list, locationBox, buttons})
            ' Enter presses Add and closes the dialog with OK. Open has no DialogResult, so
            ' clicking it only relists and leaves the form open.
            form.AcceptButton = add
            form.CancelButton = cancel

            ' Opening a location replaces entries and rebuilds the list in the same order, so list
            ' item i and entries(i) stay the same entry; the double-click and Add code rely on
            ' that pairing.
            Dim open As Action(Of String) = Sub(path As String)
                                                location = path
                                                locationBox.Text = path
                                                entries = ListLocation(path)
                                                list.Items.Clear()
                                                For Each entry In entries
                                                    ' Places, which have no DataType, show in brackets,
                                                    ' for example a subfolder named data as [data];
                                                    ' datasets show their name followed by the
                                                    ' lowercased type in parentheses.
                                                    list.Items.Add(If(entry.DataType Is Nothing, "[" & entry.DatasetNameString & "]", entry.DatasetNameString & " (" & entry.DataType & ")"))
                                                Next
                                            End Sub
            ' The typed path is made absolute first, so a relative entry resolves against the
            ' current directory, not against the listed location.
            AddHandler go.Click, Sub() open(IO.Path.GetFullPath(locationBox.Text))
            AddHandler list.DoubleClick, Sub()
                                             ' Only places are opened; double-clicking a dataset,
                                             ' layer file or map document does nothing. entries is
                                             ' read at click time, so it is the list from the
                                             ' latest open.
                                             If list.SelectedIndex >= 0 AndAlso entries(list.SelectedIndex).DataType Is Nothing Then open(entries(list.SelectedIndex).Database)
                                         End Sub
            ' The first listing is built before the form is shown, so the list is already filled
            ' when the dialog appears.
            open(location)

            DatasetsValue = Nothing
            If form.ShowDialog() = DialogResult.OK Then
                DatasetsValue = New DialogDatasets
                For Each index As Integer In list.SelectedIndices
                    ' Selected places are skipped, so picking only folders and pressing Add yields
                    ' an empty collection.
                    If entries(index).DataType IsNot Nothing Then DatasetsValue.Add(entries(index))
                Next
            End If
            form.Dispose()
        End Sub

        ''' <summary>
        ''' What a location holds: places to open (DataType Nothing, Database = their path) and datasets.
        ''' </summary>
        Private Shared Function ListLocation(ByVal location As String) As List(Of DialogDataset)
            ' A location that matches none of the branches below, such as a path that does not
            ' exist, yields an empty list.
            Dim entries As New List(Of DialogDataset)
            Dim folder As New DirectoryInfo(location)
            Dim workspace As IWorkspace = Nothing
            ' The branches are exclusive and tried in order. A location opened as a geodatabase or
            ' connection file lists only that workspace's datasets, with no '..' entry or
            ' subfolders.
            If WorkspaceFactory.IsFileDatabaseWorkspaceFactory(folder) Then
                workspace = New FileWorkspace().GetWorkspace(location)
            ElseIf location.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) Then
                workspace = New PersonalWorkspace().GetWorkspace(location)
            ElseIf location.EndsWith(".sde", StringComparison.OrdinalIgnoreCase) Then
                workspace = New SDELoginChecker(New FileInfo(location)).CreateWorkspace()
            ElseIf folder.Exists Then
                ' '..' leads to the parent folder; a drive root has no parent and gets no such
                ' entry.
                If folder.Parent IsNot Nothing Then entries.Add(New DialogDataset With {.DatasetNameString = "..", .Database = folder.Parent.FullName})
                ' Subfolders (geodatabase folders among them), .mdb files and .sde files become
                ' places whose Database is their full path, so double-clicking one passes that
                ' path back through ListLocation.
                For Each place As FileSystemInfo In folder.GetDirectories().Cast(Of FileSystemInfo)().Concat(folder.GetFiles("*.mdb")).Concat(folder.GetFiles("*.sde"))
                    entries.Add(New DialogDataset With {.DatasetNameString = place.Name, .Database = place.FullName})
                Next
                Dim factories As New ArcObjectsFactory
                ' Each file-based workspace factory opens the same folder and contributes datasets
                ' of its own kind; the 0 passes no parent window handle to OpenFromFile.
                For Each factory In {factories.ShapefileFactory, factories.CadFactory, factories.SDCFactory, factories.RasterWorkspaceFactory, factories.TinWorkspaceFactory, factories.ArcInfoWorkspaceFactory}
                    AddDatasets(factory.OpenFromFile(location, 0), entries)
                Next
                ' Only a VPF database's subfolders are VPF coverages.
                If WorkspaceFactory.IsVPFWorkspaceFactory(folder) Then AddDatasets(factories.VPFFactory.OpenFromFile(location, 0), entries)
                For Each document In folder.GetFiles("*.lyr").Concat(folder.GetFiles("*.mxd"))
                    ' Layer files and map documents become entries with a DataType but no Dataset;
                    ' AddLayerDialog loads these by their path.
                    Dim type As String = If(document.Extension.Equals(".lyr", StringComparison.OrdinalIgnoreCase), Resources.Layer, Resources.MapDocument)
                    entries.Add(New DialogDataset With {.DataType = type.ToLower, .DatasetNameString = document.Name, .Database = document.FullName})
                Next
            End If
            ' workspace is set only by the geodatabase, personal geodatabase and .sde branches;
            ' the plain folder branch has already added its datasets above.
            If workspace IsNot Nothing Then AddDatasets(workspace, entries)
            Return entries
        End Function

        ' The resource naming the data type of a file-based dataset, by workspace category and dataset type.
        Private Shared ReadOnly FileDataTypes As New Dictionary(Of String, String) From {
            {"shapefiles/FeatureClass", "Shapefile"}, {"cad workspace/CadDrawing", "CADDrawing"}, {"cad workspace/FeatureDataset", "CADFeatureDataset"},
            {"sdc data/FeatureDataset", "SDCFeatureDataset"}, {"arcinfo workspace/FeatureDataset", "Coverage"}, {"tin data/Tin", "TINDataset"},
            {"vpf data/FeatureDataset", "VPFCoverage"}, {"raster data/RasterDataset", "RasterDataset"}}

        ''' <summary>
        ''' Adds the workspace's datasets with the data type of their kind and the path that holds them
        ''' (a geodatabase's datasets: the geodatabase's path).
        ''' </summary>
        Private Shared Sub AddDatasets(ByVal workspace As IWorkspace, ByVal entries As List(Of DialogDataset))
            Dim datasets As IEnumDataset = workspace.Datasets(esriDatasetType.esriDTAny)
            Dim dataset As IDataset = datasets.Next()
            Do Until dataset Is Nothing
                Dim datasetName As IDatasetName = CType(dataset.FullName, IDatasetName)
                ' The category is lowercased so it matches the lowercase Select cases and the
                ' FileDataTypes keys.
                Dim category As String = datasetName.WorkspaceName.Category.ToLower
                ' Drops the enum prefix, so esriDTFeatureClass becomes FeatureClass.
                Dim kind As String = dataset.Type.ToString().Substring("esriDT".Length)
                Dim key As String = Nothing
                ' Geodatabase categories build the resource name from a prefix plus the kind, so a
                ' file geodatabase feature class looks up FileGeodatabaseFeatureClass. Every other
                ' category goes through FileDataTypes, so shapefiles/FeatureClass gives Shapefile.
                Select Case category
                    Case "file geodatabase"
                        key = "FileGeodatabase" & kind
                    Case "personal geodatabase"
                        key = "PersonalGeodatabase" & kind
                    Case "spatial database connection"
                        key = "SDE" & kind
                    Case Else
                        FileDataTypes.TryGetValue(category & "/" & kind, key)
                End Select
                ' A kind with no key, or with no resource string of that name, is left out of the
                ' list; showing a new kind needs both.
                Dim type As String = If(key Is Nothing, Nothing, Resources.ResourceManager.GetString(key, Resources.Culture))
                If type IsNot Nothing Then
                    ' Shapefile names get .shp appended, so roads becomes roads.shp, and both the
                    ' shown name and the path below name the file itself.
                    Dim name As String = dataset.BrowseName & If(key = "Shapefile", ".shp", "")
                    Dim database As String = workspace.PathName
                    ' Geodatabase datasets share the workspace path. A file-system dataset gets
                    ' its own path: workspace folder C:\data and name roads.shp give
                    ' C:\data\roads.shp.
                    If workspace.Type = esriWorkspaceType.esriFileSystemWorkspace Then database = IO.Path.Combine(datasetName.WorkspaceName.PathName, name)
                    ' Keeping the IDataset lets AddLayerDialog build layers from its FullName
                    ' instead of from a path.
                    entries.Add(New DialogDataset With {.DataType = type.ToLower, .DatasetNameString = name, .Database = database, .Dataset = dataset})
                End If
                dataset = datasets.Next()
            Loop
        End Sub

        ''' <summary>
        ''' Shows the dialog and adds the picked datasets to the map as layers.
        ''' </summary>
        Public Shared Sub AddLayerDialog(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2)
            Dim dialog As New LayerDialog
            dialog.Show(String.Empty)
            ' Nothing means the dialog was cancelled, so nothing is added.
            If dialog.Datasets Is Nothing Then Return
            ' A layer file or map document is picked by its path alone.
            For Each picked As DialogDataset In dialog.Datasets
                Dim layers As List(Of ESRI.ArcGIS.Carto.ILayer)
                ' Entries without a Dataset are the .lyr and .mxd files, which are loaded from
                ' their path; workspace datasets are loaded from their name object.
                If picked.Dataset Is Nothing Then
                    layers = Arccommon.Layers.Preview.PathLayers(picked.Database)
                Else
                    layers = Arccommon.Layers.Preview.NameLayers(picked.Dataset.FullName)
                End If
                ' Adding from last to first leaves the first returned layer on top, since each
                ' AddLayer puts the new layer above those already in the map.
                For index As Integer = layers.Count - 1 To 0 Step -1
                    mapControl.AddLayer(layers(index))
                Next
            Next
        End Sub

        Public Class DialogDatasets
            Inherits List(Of DialogDataset)
        End Class

        ''' <summary>
        ''' One list row. DataType Nothing marks a place to open, and Database is then its path.
        ''' Otherwise DataType is the lowercased type text, Database is the geodatabase or file
        ''' path, and Dataset is the IDataset, which is Nothing for layer files and map documents.
        ''' </summary>
        Public Class DialogDataset
            Public Property DataType() As String
            Public Property DatasetNameString() As String
            Public Property Database() As String
            Public Property Dataset() As IDataset
        End Class

    End Class
End Namespace
