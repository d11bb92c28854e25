Imports System
Imports System.Data
Imports System.Xml.Serialization


Namespace HyDrawDataTestService
    
    ''' <summary>
    ''' Defines the request and reply messages a Windows Communication Foundation client exchanges
    ''' with the component data service for three operations: a base-model search reply, a request
    ''' and reply for models linked to a model family, and a request and reply for serial-number
    ''' validation. Each class is a wrapped message contract, so its public fields are written as
    ''' child elements inside one wrapper element named by WrapperName, in ascending Order. Both
    ''' model replies pair an ADO.NET DataTable with an Integer MaxData. Renaming a field or
    ''' changing an Order value or wrapper name alters the XML, so it no longer matches what the
    ''' service exchanges.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNewResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNewResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public GetSearchDataBaseModelNewResult As System.Data.DataTable
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public MaxData As Integer
        
        ''' <summary>
        ''' Leaves GetSearchDataBaseModelNewResult as Nothing and MaxData as 0 until something
        ''' assigns them, so code reading a reply built this way must allow for a missing table.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Keeps the reference to the table as given, without copying it, so rows later added
        ''' through the caller's own variable also show in this message; Me. separates each field
        ''' from the parameter that shares its name.
        ''' </summary>
        Public Sub New(ByVal GetSearchDataBaseModelNewResult As System.Data.DataTable, ByVal MaxData As Integer)
            MyBase.New
            Me.GetSearchDataBaseModelNewResult = GetSearchDataBaseModelNewResult
            Me.MaxData = MaxData
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelsLinkedByModelFamilyNew", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelsLinkedByModelFamilyNewRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public HydrawSerialNo As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public ComponentTypeId As Integer
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>  _
        Public manufacturer() As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)>  _
        Public BaseModel As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)>  _
        Public param1 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5)>  _
        Public param1value1 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6)>  _
        Public param1value2 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7)>  _
        Public param2 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8)>  _
        Public param2value1 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=9)>  _
        Public param2value2 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=10)>  _
        Public param3 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=11)>  _
        Public param3value1 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=12)>  _
        Public param3value2 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=13)>  _
        Public ApplicationID As Integer
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=14)>  _
        Public UnitType As SettingsEnumUnitType
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=15)>  _
        Public propCond1 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=16)>  _
        Public propCond2 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=17)>  _
        Public propCond3 As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=18)>  _
        Public MaxData As Integer
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=19)>  _
        Public IsMyOnlineData As Boolean
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=20)>  _
        Public DiskID As String
        
        ''' <summary>
        ''' Every field starts at its type's default: the strings and manufacturer are Nothing,
        ''' ComponentTypeId, ApplicationID and MaxData are 0, IsMyOnlineData is False, and UnitType
        ''' holds the enum's zero value.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes one argument per body member, in the same sequence as Order 0 to 20. Many
        ''' neighbouring parameters are all String, so swapping two of them, such as param1value1
        ''' and param1value2, still compiles and sends the values under the wrong elements.
        ''' </summary>
        Public Sub New(ByVal HydrawSerialNo As String, ByVal ComponentTypeId As Integer, ByVal manufacturer() As String, ByVal BaseModel As String, ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String, ByVal param2 As String, ByVal param2value1 As String, ByVal param2value2 As String, ByVal param3 As String, ByVal param3value1 As String, ByVal param3value2 As String, ByVal ApplicationID As Integer, ByVal UnitType As SettingsEnumUnitType, ByVal propCond1 As String, ByVal propCond2 As String, ByVal propCond3 As String, ByVal MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String)
            MyBase.New
            Me.HydrawSerialNo = HydrawSerialNo
            Me.ComponentTypeId = ComponentTypeId
            ' Only the array reference is stored, so changing elements of the caller's array after
            ' construction also changes what manufacturer sends; a Nothing array stays Nothing
            ' here.
            Me.manufacturer = manufacturer
            Me.BaseModel = BaseModel
            Me.param1 = param1
            Me.param1value1 = param1value1
            Me.param1value2 = param1value2
            Me.param2 = param2
            Me.param2value1 = param2value1
            Me.param2value2 = param2value2
            Me.param3 = param3
            Me.param3value1 = param3value1
            Me.param3value2 = param3value2
            Me.ApplicationID = ApplicationID
            Me.UnitType = UnitType
            Me.propCond1 = propCond1
            Me.propCond2 = propCond2
            Me.propCond3 = propCond3
            ' GetModelsLinkedByModelFamilyNewResponse has its own MaxData field, so the value set
            ' here and the value in the reply are separate fields; read the reply's field for what
            ' came back.
            Me.MaxData = MaxData
            Me.IsMyOnlineData = IsMyOnlineData
            Me.DiskID = DiskID
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelsLinkedByModelFamilyNewResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelsLinkedByModelFamilyNewResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public GetModelsLinkedByModelFamilyNewResult As System.Data.DataTable
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public MaxData As Integer
        
        ''' <summary>
        ''' Starts with the same defaults as the other reply: no table and a MaxData of 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Both values are stored unchanged, and a Nothing table is accepted, so readers of
        ''' GetModelsLinkedByModelFamilyNewResult need to check for it before reading rows.
        ''' </summary>
        Public Sub New(ByVal GetModelsLinkedByModelFamilyNewResult As System.Data.DataTable, ByVal MaxData As Integer)
            MyBase.New
            Me.GetModelsLinkedByModelFamilyNewResult = GetModelsLinkedByModelFamilyNewResult
            Me.MaxData = MaxData
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ValidateUserBySerialNumber", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class ValidateUserBySerialNumberRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public SerialNumber As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public SubscriptionExpireFlag As Boolean
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>  _
        Public SubscriptionStartDate As Date
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)>  _
        Public SubscriptionEndDate As Date
        
        ''' <summary>
        ''' SerialNumber starts as Nothing, SubscriptionExpireFlag as False and both dates as
        ''' Date.MinValue, and these are the values the fields hold when the message is serialized
        ''' unless set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The subscription flag and both dates are part of the request as well as the reply, so
        ''' this constructor needs all four values even though the reply carries its own copies.
        ''' </summary>
        Public Sub New(ByVal SerialNumber As String, ByVal SubscriptionExpireFlag As Boolean, ByVal SubscriptionStartDate As Date, ByVal SubscriptionEndDate As Date)
            MyBase.New
            Me.SerialNumber = SerialNumber
            Me.SubscriptionExpireFlag = SubscriptionExpireFlag
            ' Date is a value type, so the dates are copied into the fields, and later changes to
            ' the caller's variables do not affect the message, unlike the manufacturer array in
            ' the model request.
            Me.SubscriptionStartDate = SubscriptionStartDate
            Me.SubscriptionEndDate = SubscriptionEndDate
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ValidateUserBySerialNumberResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class ValidateUserBySerialNumberResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public ValidateUserBySerialNumberResult As Boolean
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public SubscriptionExpireFlag As Boolean
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>  _
        Public SubscriptionStartDate As Date
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)>  _
        Public SubscriptionEndDate As Date
        
        ''' <summary>
        ''' On a fresh instance the result and the expiry flag are both False and the dates are
        ''' Date.MinValue, so a False result cannot be told apart by value alone from one that was
        ''' never set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The reply carries the subscription fields under the same names as the request, at Order
        ''' 1 to 3, so the subscription details returned are read from this object, not from the
        ''' request that was sent.
        ''' </summary>
        Public Sub New(ByVal ValidateUserBySerialNumberResult As Boolean, ByVal SubscriptionExpireFlag As Boolean, ByVal SubscriptionStartDate As Date, ByVal SubscriptionEndDate As Date)
            MyBase.New
            ' The Boolean outcome sits at Order 0, so it is written first inside the wrapper,
            ' ahead of the subscription details.
            Me.ValidateUserBySerialNumberResult = ValidateUserBySerialNumberResult
            Me.SubscriptionExpireFlag = SubscriptionExpireFlag
            Me.SubscriptionStartDate = SubscriptionStartDate
            Me.SubscriptionEndDate = SubscriptionEndDate
        End Sub
    End Class
    
End Namespace
