' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.DataSourcesFile: a small working
' substitute with only the members the plug-in calls. It is not the engine.
Namespace ESRI.ArcGIS.DataSourcesFile

    Public Enum esriCoverageType
        esriArcInfoCoverage = 1
        esriPCArcInfoCoverage = 2
    End Enum

    Public Interface ICoverageName
        ReadOnly Property CoverageType As esriCoverageType
    End Interface

End Namespace
