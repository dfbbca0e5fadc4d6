Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Windows.Forms

''' <summary>
''' Builds the plug-in's map control behind the licence check: the constructor is not run (it stops
''' at the check on every machine here); its steps after the check are run through reflection.
''' </summary>
Friend Module BehindLicence

    Private Const Instance As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Friend Function CreateMapControl() As Tools.MapControl
        Dim control = CType(FormatterServices.GetUninitializedObject(GetType(Tools.MapControl)), Tools.MapControl)
        ' The base constructors (UserControl and the application's MapControl) run as usual.
        GetType(Global.Galrono.Compass.Map.MapControl).GetConstructor(Instance, Nothing, Type.EmptyTypes, Nothing).Invoke(control, Nothing)
        SetField(control, "HasArcMapValue", Global.Galrono.Compass.Map.ArcMap.HasArcMap)

        ' New, after LicenseApplication: InitializeComponent, Setup (after its own check), and the rest.
        Run(control, "InitializeComponent")
        control.Icon = Global.Galrono.Compass.Map.ArcEngine.Resources.GetImageResource(CStr(GetType(Tools.MapControl).GetField("ArcMapImage", BindingFlags.Static Or BindingFlags.NonPublic).GetRawConstantValue()))
        control.Text = "ArcEngine"
        Run(control, "SetupArcMap")
        SetField(control, "WorkspaceConnections", Global.Galrono.Compass.Map.Arccommon.Workspace.SDEConnectionCollection.Connections)
        control.UseNativeInterface = True
        SetField(control, "MapSpatialReferences", New Global.Galrono.Compass.Map.Arccommon.SpatialReference.ArcMapSpatialReferences)
        Return control
    End Function

    Friend Function Run(ByVal target As Object, ByVal method As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(method, Instance).Invoke(target, args)
    End Function

    Friend Function GetField(ByVal target As Object, ByVal name As String) As Object
        ' A WithEvents field is compiled as a property.
        Dim field = target.GetType().GetField(name, Instance)
        If field Is Nothing Then Return target.GetType().GetProperty(name, Instance).GetValue(target)
        Return field.GetValue(target)
    End Function

    Friend Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, Instance).SetValue(target, value)
    End Sub

    ' Hands the form of type T (that fits, when given) to reply once it shows, from a timer, while
    ' the code under test waits on it.
    Friend Sub WhenShown(Of T As Form)(ByVal reply As Action(Of T), Optional ByVal fits As Func(Of T, Boolean) = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim form = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) fits Is Nothing OrElse fits(f))
                                   If form Is Nothing Then Return
                                   timer.Dispose()
                                   reply(form)
                               End Sub
        timer.Start()
    End Sub

End Module
