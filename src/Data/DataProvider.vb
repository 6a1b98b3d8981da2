Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Caching
Imports System.Reflection
Imports Microsoft.VisualBasic
Imports DotNetNuke

Namespace Data

''' <summary>
''' Base for the module's data access. The concrete class is the default provider of the "data"
''' provider configuration.
''' </summary>
Public MustInherit Class DataProvider
    Private Const ProviderType As String = "data"
    Private Const [NameSpace] As String = "PRIRIMEX.DNN.Modules.SimpleFeedback.Data"
    Private Const AssemblyName As String = "PRIRIMEX.DNN.Modules.SimpleFeedback"


    Public MustOverride Function ListSimpleFeedback() As IDataReader
    Public MustOverride Function GetSimpleFeedbackByModules(ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Function GetSimpleFeedback(ByVal ItemID As Integer, ByVal ModuleId As Integer) As IDataReader

    Public MustOverride Function AddSimpleFeedback(ByVal ModuleId As Integer, ByVal Field1 As String) As Integer
    Public MustOverride Sub UpdateSimpleFeedback(ByVal ItemId As Integer, ByVal Field1 As String)
    Public MustOverride Sub DeleteSimpleFeedback(ByVal ItemID As Integer)

    ' returns a new instance of the configured provider
    Public Shared Function Instance() As DataProvider

        Dim cache As Caching.Cache
        ' The cache holds the provider's constructor, not an instance, so every call below creates
        ' a new provider object.
        Dim key As String = "PRIRIMEX.DNN.Modules.SimpleFeedback.Data.dataprovider"
        ' Needs a current HTTP request. Outside one, HttpContext.Current is Nothing.
        cache = HttpContext.Current.Cache
        If cache(key) Is Nothing Then

            ' get the provider configuration based on the type
            Dim objProviderConfiguration As ProviderConfiguration = _
                ProviderConfiguration.GetProviderConfiguration(ProviderType)

            ' For a default provider named P this builds
            ' "PRIRIMEX.DNN.Modules.SimpleFeedback.Data.P,PRIRIMEX.DNN.Modules.SimpleFeedback.P".
            ' The class must sit in that namespace, inside an assembly named that way.
            Try
                ' get the provider assemblyqualified name
                Dim strProviderName As String = [NameSpace] & "." & _
                    objProviderConfiguration.DefaultProvider & "," & AssemblyName & "." & objProviderConfiguration.DefaultProvider

                ' reflect the provider to get it's class
                Dim objDataProviderType As Type = Type.GetType(strProviderName, True)

                ' add the constructor to the cache
                cache.Insert(key, objDataProviderType.GetConstructor(Type.EmptyTypes))
            Catch ex As Exception
                Throw New InvalidOperationException("The data provider could not be loaded, or it has no public parameterless constructor.", ex)
            End Try
        End If
        ' The provider class needs a public parameterless constructor. If loading failed above,
        ' nothing was cached, the error was thrown, and the lookup runs again on the next call.
        Return CType(CType(cache(key), ConstructorInfo).Invoke(Nothing), DataProvider)

    End Function

End Class

End Namespace
