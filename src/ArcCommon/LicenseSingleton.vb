Imports ESRI.ArcGIS.esriSystem

Namespace Global.Galrono.Compass.Map.Arccommon
    ''' <summary>
    ''' Checks out the ArcGIS Engine licence once for the process. A successful checkout is kept
    ''' (and its AoInitialize held alive); a refusal is never remembered, so every later call asks
    ''' again and throws again.
    ''' </summary>
    Public NotInheritable Class LicenseSingleton

        Private Shared ReadOnly SyncRoot As New Object()
        Private Shared LicenseInitializer As IAoInitialize

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Checks out the Engine licence, or throws an ApplicationException when it can't be had.
        ''' </summary>
        Public Shared Sub LicenseApplication()
            SyncLock SyncRoot
                If LicenseInitializer IsNot Nothing Then Return

                Dim aoInit As IAoInitialize = New AoInitialize
                Dim status As esriLicenseStatus = aoInit.IsProductCodeAvailable(esriLicenseProductCode.esriLicenseProductCodeEngine)
                If status = esriLicenseStatus.esriLicenseAvailable Then
                    status = aoInit.Initialize(esriLicenseProductCode.esriLicenseProductCodeEngine)
                End If

                If status <> esriLicenseStatus.esriLicenseCheckedOut Then
                    Throw New ApplicationException("The ArcGIS Engine licence could not be checked out (" & status.ToString() & ").")
                End If

                LicenseInitializer = aoInit
            End SyncLock
        End Sub
    End Class
End Namespace
