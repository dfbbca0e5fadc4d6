' Checks the plug-in's resources: localised strings through the MLString module, an embedded
' image, and the layout of the information form. The strings test switches culture between calls
' and puts the thread's UI culture back afterwards.
Imports System.Globalization
Imports System.Threading
Imports System.Drawing
Imports System.Windows.Forms
Imports Galrono.Compass.Map.ArcEngine.Tools.Attribute

Public Class ResourceTests

    ' MLString is a Friend module of the plug-in.
    Private Shared Function MLString(ByVal name As String, ParamArray args() As Object) As Object
        ' Found by full name through the assembly of Resources, then a method is looked up by name
        ' and invoked with no instance; a wrong name makes GetMethod return Nothing, and Invoke
        ' then fails.
        Dim mlModule = GetType(Global.Galrono.Compass.Map.ArcEngine.Resources).Assembly.GetType("Galrono.Compass.Map.ArcEngine.MLString")
        Return mlModule.GetMethod(name).Invoke(Nothing, args)
    End Function

    <Fact>
    Public Sub MultiLangStringsFollowTheCulture()
        Dim before = Thread.CurrentThread.CurrentUICulture
        Try
            MLString("ml_UseCulture", New CultureInfo("de"))
            Assert.Equal("Ebenen", MLString("ml_string", 3, ""))
            ' Resource 1 reads the same under German.
            Assert.Equal("ArcEngine", MLString("ml_resource", 1))
            MLString("ml_UseCulture", New CultureInfo("en"))
            Assert.Equal("Layers", MLString("ml_string", 3, ""))
        Finally
            ' Restored in Finally, so a failed assertion still puts back the thread's UI culture
            ' for later tests.
            Thread.CurrentThread.CurrentUICulture = before
        End Try
    End Sub

    <Fact>
    Public Sub ImageResourceLoads()
        Using image = Global.Galrono.Compass.Map.ArcEngine.Resources.GetImageResource("imgArcMap.png")
            Assert.True(image.Width > 0)
        End Using
    End Sub

    <Fact>
    Public Sub InformationFormIsLaidOut()
        Using form As New FormInformationTool(New AttributeLayers)
            ' Forces layout so the controls' bounds are final before they are compared.
            form.PerformLayout()
            Dim label = form.Controls("lblSiteID")
            Dim tree = form.Controls("trvSites")
            Dim splitter = form.Controls("Splitter1")
            Dim list = form.Controls("lvwAttributes")
            Assert.Equal("Information", form.Text)
            Assert.Equal(New Size(500, 350), form.Size)
            Assert.Equal(0, label.Top)
            Assert.Equal(label.Bottom, tree.Top)
            Assert.Equal(tree.Right, splitter.Left)
            ' The list sits right of the tree and reaches the client area's right edge.
            Assert.True(list.Left >= tree.Right AndAlso list.Right = form.ClientSize.Width)
            Assert.Equal(form.ClientSize.Height, list.Bottom)
        End Using
    End Sub

End Class
