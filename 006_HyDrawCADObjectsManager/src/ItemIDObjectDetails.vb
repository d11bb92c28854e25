Imports Autodesk.AutoCAD.DatabaseServices

Public Class ItemIDObjectDetails
    ''' <summary>
    ''' Unlike the other string fields it has no initializer, so after the parameterless constructor
    ''' ItemID returns Nothing until set, while ComponentType, ModelCode, Handle and AccessoryID
    ''' return an empty string.
    ''' </summary>
    Private ItemIDField As String
    Private ComponentTypeField As String = String.Empty
    Private ModelCodeField As String = String.Empty
    Private EntityHandleField As String = String.Empty
    ''' <summary>
    ''' A default-constructed ObjectId is the null id, so ObjectID reports IsNull until a caller
    ''' assigns the entity's real id.
    ''' </summary>
    Private EntityObjectIDField As ObjectId = New ObjectId

    Private AccessoryIDField As String = String.Empty
    Private IsAccessoryField As Boolean = False
    ''' <summary>
    ''' Starts at zero; neither constructor assigns it.
    ''' </summary>
    Private ItemIDSeqNumField As Integer

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets only the four identifying strings; ObjectID, the accessory fields and the sequence
    ''' number keep their defaults and must be set through their properties afterwards.
    ''' </summary>
    Public Sub New(ItemID As String, ComponentType As String, ModelCode As String, EntityHandle As String)
        ItemIDField = ItemID
        ComponentTypeField = ComponentType
        ModelCodeField = ModelCode
        EntityHandleField = EntityHandle
    End Sub
    Public Property ItemIDSeqNumber As Integer
        Set(value As Integer)
            ItemIDSeqNumField = value
        End Set
        Get
            Return ItemIDSeqNumField
        End Get
    End Property
    Public Property IsAccessory As Boolean
        Set(value As Boolean)
            IsAccessoryField = value
        End Set
        Get
            Return IsAccessoryField
        End Get

    End Property
    Public Property AccessoryID As String
        Set(value As String)
            AccessoryIDField = value
        End Set
        Get
            Return AccessoryIDField
        End Get

    End Property
    ''' <summary>
    ''' Stored apart from Handle; assigning one never updates the other, so callers must keep the
    ''' two consistent.
    ''' </summary>
    Public Property ObjectID() As ObjectId
        Set(koordinat As ObjectId)
            EntityObjectIDField = koordinat
        End Set
        Get
            Return EntityObjectIDField
        End Get
    End Property
    ''' <summary>
    ''' The setter stores the value as given, including Nothing, with no check.
    ''' </summary>
    Public Property Handle() As String
        Set(koordinat As String)
            EntityHandleField = koordinat
        End Set
        Get
            Return EntityHandleField
        End Get
    End Property
    Public Property ModelCode() As String
        Set(koordinat As String)
            ModelCodeField = koordinat
        End Set
        Get
            Return ModelCodeField
        End Get
    End Property
    Public Property ComponentType() As String
        Set(koordinat As String)
            ComponentTypeField = koordinat
        End Set
        Get
            Return ComponentTypeField
        End Get
    End Property
    Public Property ItemID() As String
        Set(koordinat As String)
            ItemIDField = koordinat
        End Set
        Get
            Return ItemIDField
        End Get
    End Property
End Class
