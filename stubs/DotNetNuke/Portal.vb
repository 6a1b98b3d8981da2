' Stand-in for the portal's settings, module settings store, provider configuration and object
' filler. Module settings live in memory for as long as the site runs.
Imports System.Configuration
Imports System.Data
Imports System.Reflection

Public Class PortalSettings

    ''' <summary>
    ''' The portal's address, from the appSettings key "PortalEmail".
    ''' </summary>
    Public ReadOnly Property Email() As String
        Get
            Return ConfigurationManager.AppSettings("PortalEmail")
        End Get
    End Property

    ''' <summary>
    ''' A copy of the settings stored for the module; empty when none are.
    ''' </summary>
    Public Shared Function GetModuleSettings(ByVal ModuleId As Integer) As Hashtable
        SyncLock ModuleController.ModuleSettings
            Dim objSettings As Hashtable = CType(ModuleController.ModuleSettings(ModuleId), Hashtable)
            If objSettings Is Nothing Then Return New Hashtable
            Return CType(objSettings.Clone(), Hashtable)
        End SyncLock
    End Function

End Class

Public Class ModuleController

    ' Module id to that module's Hashtable of settings.
    Friend Shared ReadOnly ModuleSettings As New Hashtable

    Public Sub UpdateModuleSetting(ByVal ModuleId As Integer, ByVal SettingName As String, ByVal SettingValue As String)
        SyncLock ModuleSettings
            If ModuleSettings(ModuleId) Is Nothing Then ModuleSettings(ModuleId) = New Hashtable
            CType(ModuleSettings(ModuleId), Hashtable)(SettingName) = SettingValue
        End SyncLock
    End Sub

End Class

Public Class ProviderConfiguration

    Public Property DefaultProvider As String

    ''' <summary>
    ''' Reads the appSettings key "(provider type).defaultProvider", e.g. "data.defaultProvider".
    ''' </summary>
    Public Shared Function GetProviderConfiguration(ByVal strProvider As String) As ProviderConfiguration
        Return New ProviderConfiguration With {.DefaultProvider = ConfigurationManager.AppSettings(strProvider & ".defaultProvider")}
    End Function

End Class

Public Class CBO

    ''' <summary>
    ''' One object of objType a row, then closes the reader.
    ''' </summary>
    Public Shared Function FillCollection(ByVal dr As IDataReader, ByVal objType As Type) As ArrayList
        Dim objFillCollection As New ArrayList
        Try
            While dr.Read()
                objFillCollection.Add(CreateItem(dr, objType))
            End While
        Finally
            dr.Close()
        End Try
        Return objFillCollection
    End Function

    ''' <summary>
    ''' The first row as an object of objType, or Nothing when there is none; closes the reader.
    ''' </summary>
    Public Shared Function FillObject(ByVal dr As IDataReader, ByVal objType As Type) As Object
        Try
            If dr.Read() Then Return CreateItem(dr, objType)
            Return Nothing
        Finally
            dr.Close()
        End Try
    End Function

    ' Each column fills the property of the same name, case aside; NULL leaves it unset.
    Private Shared Function CreateItem(ByVal dr As IDataReader, ByVal objType As Type) As Object
        Dim objItem As Object = Activator.CreateInstance(objType)
        For i As Integer = 0 To dr.FieldCount - 1
            Dim objProperty As PropertyInfo = objType.GetProperty(dr.GetName(i), BindingFlags.IgnoreCase Or BindingFlags.Public Or BindingFlags.Instance)
            If objProperty IsNot Nothing AndAlso Not dr.IsDBNull(i) Then
                objProperty.SetValue(objItem, Convert.ChangeType(dr.GetValue(i), objProperty.PropertyType), Nothing)
            End If
        Next
        Return objItem
    End Function

End Class
