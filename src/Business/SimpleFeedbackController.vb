' Moves feedback records, each an item id, a module id and one text field, between callers and the
' configured data provider. Every controller method gets the provider from
' Data.DataProvider.Instance(). It then either lets CBO build SimpleFeedbackInfo objects from the
' returned reader or passes chosen fields straight to the provider.
Imports Microsoft.VisualBasic
Imports System.Web.Mail
Imports DotNetNuke

Namespace Business


    Public Class SimpleFeedbackInfo

#Region " Private Members "

        Private _ItemId As Integer
        Private _ModuleId As Integer
        Private _Field1 As String

#End Region

#Region " Public Properties "

        Public Property ItemId() As Integer
            Get
                Return _ItemId
            End Get
            Set(ByVal Value As Integer)
                _ItemId = Value
            End Set
        End Property

        Public Property ModuleId() As Integer
            Get
                Return _ModuleId
            End Get
            Set(ByVal Value As Integer)
                _ModuleId = Value
            End Set
        End Property

        Public Property Field1() As String
            Get
                Return _Field1
            End Get
            Set(ByVal Value As String)
                _Field1 = Value
            End Set
        End Property

#End Region

    End Class

    Public Class SimpleFeedbackController

#Region " Public Methods "

        ''' <summary>
        ''' Passes no module id to the provider, unlike GetByModules.
        ''' </summary>
        Public Function List() As ArrayList
            Return CBO.FillCollection(Data.DataProvider.Instance().ListSimpleFeedback(), GetType(SimpleFeedbackInfo))
        End Function

        Public Function GetByModules(ByVal ModuleId As Integer) As ArrayList
            Return CBO.FillCollection(Data.DataProvider.Instance().GetSimpleFeedbackByModules(ModuleId), GetType(SimpleFeedbackInfo))
        End Function

        ''' <summary>
        ''' The record is looked up by item id together with module id, and the object from
        ''' CBO.FillObject is cast back to SimpleFeedbackInfo.
        ''' </summary>
        Public Function [Get](ByVal ItemID As Integer, ByVal ModuleId As Integer) As SimpleFeedbackInfo
            Return CType(CBO.FillObject(Data.DataProvider.Instance().GetSimpleFeedback(ItemID, ModuleId), GetType(SimpleFeedbackInfo)), SimpleFeedbackInfo)
        End Function

        ''' <summary>
        ''' ItemId on the object is not sent, and the integer returned is whatever the provider's
        ''' add call gives back.
        ''' </summary>
        Public Function Add(ByVal objSimpleFeedback As SimpleFeedbackInfo) As Integer
            Return Data.DataProvider.Instance().AddSimpleFeedback(objSimpleFeedback.ModuleId, objSimpleFeedback.Field1)
        End Function

        ''' <summary>
        ''' ModuleId is not sent, so an update cannot move a record to another module.
        ''' </summary>
        Public Sub Update(ByVal objSimpleFeedback As SimpleFeedbackInfo)
            Data.DataProvider.Instance().UpdateSimpleFeedback(objSimpleFeedback.ItemId, objSimpleFeedback.Field1)
        End Sub

        Public Sub Delete(ByVal ItemID As Integer)
            Data.DataProvider.Instance().DeleteSimpleFeedback(ItemID)
        End Sub

#End Region

    End Class

End Namespace
