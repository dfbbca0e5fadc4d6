' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.esriSystem: a small working substitute
' with only the members the plug-in calls. It is not the engine.
Namespace ESRI.ArcGIS.esriSystem

    Public Enum esriLicenseProductCode
        esriLicenseProductCodeEngine = 10
    End Enum

    Public Enum esriLicenseStatus
        esriLicenseAvailable = 10
        esriLicenseNotLicensed = 20
        esriLicenseUnavailable = 30
        esriLicenseFailure = 40
        esriLicenseCheckedOut = 50
    End Enum

    Public Interface IAoInitialize
        Function Initialize(productCode As esriLicenseProductCode) As esriLicenseStatus
        Function IsProductCodeAvailable(productCode As esriLicenseProductCode) As esriLicenseStatus
    End Interface

    ' Stands for the licence server. There is none here, so every request is refused;
    ' nothing changes that.
    Public Class AoInitialize
        Implements IAoInitialize

        Public Function Initialize(productCode As esriLicenseProductCode) As esriLicenseStatus Implements IAoInitialize.Initialize
            ' The product code is ignored: the same refusal comes back for any code, where the
            ' engine would answer according to the licence for that product.
            Return esriLicenseStatus.esriLicenseNotLicensed
        End Function

        Public Function IsProductCodeAvailable(productCode As esriLicenseProductCode) As esriLicenseStatus Implements IAoInitialize.IsProductCodeAvailable
            Return esriLicenseStatus.esriLicenseUnavailable
        End Function
    End Class

    Public Interface IName
    End Interface

    Public Interface IFileName
        Property Path As String
    End Interface

    Public Class FileNameClass
        Implements IFileName, IName

        Public Property Path As String Implements IFileName.Path
    End Class

    Public Interface IEnumName
        Function [Next]() As IName
        Sub Reset()
    End Interface

    Public Interface IEnumNameEdit
        Sub Add(name As IName)
    End Interface

    Public Class NamesEnumerator
        Implements IEnumName, IEnumNameEdit

        Private ReadOnly Names As New List(Of IName)
        Private Position As Integer

        Public Sub Add(name As IName) Implements IEnumNameEdit.Add
            Names.Add(name)
        End Sub

        Public Function [Next]() As IName Implements IEnumName.Next
            If Position >= Names.Count Then Return Nothing
            Position += 1
            Return Names(Position - 1)
        End Function

        Public Sub Reset() Implements IEnumName.Reset
            Position = 0
        End Sub
    End Class

    Public Interface IPropertySet
        Sub SetProperty(name As String, value As Object)
        Function GetProperty(name As String) As Object
        ReadOnly Property Count As Integer
    End Interface

    ' Names are compared without regard to case.
    Public Class PropertySetClass
        Implements IPropertySet

        Private ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetProperty(name As String, value As Object) Implements IPropertySet.SetProperty
            Values(name) = value
        End Sub

        Public Function GetProperty(name As String) As Object Implements IPropertySet.GetProperty
            Dim value As Object = Nothing
            Values.TryGetValue(name, value)
            Return value
        End Function

        Public ReadOnly Property Count As Integer Implements IPropertySet.Count
            Get
                Return Values.Count
            End Get
        End Property
    End Class

    Public Interface ITrackCancel
        Sub Cancel()
        Function [Continue]() As Boolean
    End Interface

End Namespace
