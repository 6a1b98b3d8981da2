Imports System.Configuration
Imports System.Web
Imports PRIRIMEX.DNN.Modules.SimpleFeedback.Business
Imports Xunit

''' <summary>
''' The controller on the provider that the site's web.config names, in the database that
''' stubs/site.sh prepares.
''' </summary>
Public Class DataProviderTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this setup runs before every test and each one
    ''' gets a new HttpContext, whose Cache is what both DataProvider.Instance and the cache removal
    ''' below rely on.
    ''' </summary>
    Public Sub New()
        ' DataProvider.Instance caches through HttpContext.Current, which needs these under Mono;
        ' the last makes Mono read the configuration from the web.config in .appPath.
        AppDomain.CurrentDomain.SetData(".appPath", Browser.SiteDir)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(New IO.StringWriter()))
    End Sub

    <Fact>
    Public Sub ControllerKeepsItemsPerModule()
        Dim controller As New SimpleFeedbackController
        ' A random module id well above small fixed ids keeps rows from earlier runs in the same
        ' database out of the per-module checks; moduleId + 1 still fits in an Integer.
        Dim moduleId As Integer = New Random().Next(1000, 1000000000)
        Dim first As Integer = controller.Add(New SimpleFeedbackInfo With {.ModuleId = moduleId, .Field1 = "first"})
        Dim second As Integer = controller.Add(New SimpleFeedbackInfo With {.ModuleId = moduleId, .Field1 = "second"})
        Dim other As Integer = controller.Add(New SimpleFeedbackInfo With {.ModuleId = moduleId + 1, .Field1 = "other"})

        ' Only this module's two rows come back, in the ItemId order the provider sorts by, with
        ' the earlier insert holding the lower id.
        Assert.Equal({first, second}, controller.GetByModules(moduleId).Cast(Of SimpleFeedbackInfo).Select(Function(i) i.ItemId))
        Assert.Equal("second", controller.Get(second, moduleId).Field1)
        ' Get matches both ids, so the right item under the wrong module finds no row and yields
        ' Nothing.
        Assert.Null(controller.Get(second, moduleId + 1))
        ' The update matches on ItemId alone, so ModuleId is left unset.
        controller.Update(New SimpleFeedbackInfo With {.ItemId = second, .Field1 = "changed"})
        Assert.Equal("changed", controller.Get(second, moduleId).Field1)
        controller.Delete(first)

        ' List spans every module and keeps rows from earlier runs, so only membership is checked.
        Dim rest As List(Of Integer) = controller.List().Cast(Of SimpleFeedbackInfo).Select(Function(i) i.ItemId).ToList()
        Assert.DoesNotContain(first, rest)
        Assert.Contains(second, rest)
        Assert.Contains(other, rest)
    End Sub

    <Fact>
    Public Sub InstanceTellsWhyTheProviderDoesNotLoad()
        Dim configured As String = ConfigurationManager.AppSettings("data.defaultProvider")
        ' Dropping the cached instance forces Instance to load the provider again from the changed
        ' setting.
        HttpContext.Current.Cache.Remove("PRIRIMEX.DNN.Modules.SimpleFeedback.Data.dataprovider")
        ConfigurationManager.AppSettings("data.defaultProvider") = "MissingDataProvider"
        Try
            Dim ex As Exception = Assert.Throws(Of InvalidOperationException)(Function() Data.DataProvider.Instance())
            Assert.Contains("MissingDataProvider", ex.InnerException.Message)
        Finally
            ' Restored even when the assertion fails, so later tests load the configured provider.
            ConfigurationManager.AppSettings("data.defaultProvider") = configured
        End Try
    End Sub

End Class
