' Converts spatial reference unit types from the ArcGIS geometry library to the application's
' Unit.UnitTypes and back. The two Select Case tables pair the same eight units, so converting one
' of those units there and back gives the starting value. Not every pair is an exact match: the
' survey mile pairs with Miles, and the Clarke yard pairs with Yards.
Imports ESRI.ArcGIS.Geometry
Imports Galrono.Compass.BusinessLayer.Spatial

Module ArcMapUnitConversions

    ''' <summary>
    ''' A unit outside the eight cases matches no Case and reaches End Function without a Return, so
    ''' Visual Basic returns the default value of UnitTypes.
    ''' </summary>
    Friend Function ArcMapUnit2GalronoUnit(ByVal unit As esriSRUnitType) As Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes
        Select Case unit
            Case esriSRUnitType.esriSRUnit_Degree : Return Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes.DecimalDegrees
            Case esriSRUnitType.esriSRUnit_Foot : Return Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes.Feet
            Case esriSRUnitType.esriSRUnit_Kilometer : Return Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes.Kilometers
            Case esriSRUnitType.esriSRUnit_Meter : Return Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes.Meters
            ' Miles stands for the survey mile here, and GalronoUnit2ArcMapUnit maps Miles back to
            ' esriSRUnit_SurveyMile.
            Case esriSRUnitType.esriSRUnit_SurveyMile : Return Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes.Miles
            Case esriSRUnitType.esriSRUnit_NauticalMile : Return Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes.NauticalMiles
            Case esriSRUnitType.esriSRUnit_SurveyFoot : Return Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes.SurveyFeet
            ' Yards is paired with the Clarke yard in both directions, so Yards always becomes
            ' esriSRUnit_ClarkeYard.
            Case esriSRUnitType.esriSRUnit_ClarkeYard : Return Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes.Yards
        End Select
    End Function

    ''' <summary>
    ''' This is the inverse of ArcMapUnit2GalronoUnit for the eight listed units. Any other value
    ''' returns the default esriSRUnitType.
    ''' </summary>
    Friend Function GalronoUnit2ArcMapUnit(ByVal unitType As Global.Galrono.Compass.BusinessLayer.Spatial.Unit.UnitTypes) As ESRI.ArcGIS.Geometry.esriSRUnitType
        Select Case unitType
            ' Unit.UnitTypes is reached through the BusinessLayer.Spatial import and is the same
            ' enum that the signature names in full.
            Case Unit.UnitTypes.DecimalDegrees : Return esriSRUnitType.esriSRUnit_Degree
            Case Unit.UnitTypes.Feet : Return esriSRUnitType.esriSRUnit_Foot
            Case Unit.UnitTypes.Kilometers : Return esriSRUnitType.esriSRUnit_Kilometer
            Case Unit.UnitTypes.Meters : Return esriSRUnitType.esriSRUnit_Meter
            Case Unit.UnitTypes.Miles : Return esriSRUnitType.esriSRUnit_SurveyMile
            Case Unit.UnitTypes.NauticalMiles : Return esriSRUnitType.esriSRUnit_NauticalMile
            Case Unit.UnitTypes.SurveyFeet : Return esriSRUnitType.esriSRUnit_SurveyFoot
            Case Unit.UnitTypes.Yards : Return esriSRUnitType.esriSRUnit_ClarkeYard
        End Select
    End Function


End Module
