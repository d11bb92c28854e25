Option Strict On
Option Explicit On


Namespace HyDrawDataTestService

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFilesResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchUpdatedVisioFilesResponse

        ''' <summary>
        ''' Array of VisioFilesData at Order 0, so it is read first inside the wrapper. No Name is
        ''' given, so the field name becomes the XML element name, and renaming the field changes
        ''' what the message must contain.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public FetchUpdatedVisioFilesResult() As HyDrawCAD_DataInterface.HyDrawDataTestService.VisioFilesData

        ''' <summary>
        ''' Order 1 Boolean, read after the result array. Being a value type it defaults to False,
        ''' so a False here is indistinguishable from a flag that was never filled.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public IsWholeLibraryUpdated As Boolean

        ''' <summary>
        ''' Order 2, the last body member of this reply. A Date can never be Nothing, so code that
        ''' needs to recognise an unset date has to compare against Date.MinValue, which is what the
        ''' parameterless constructor leaves here.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>
        Public LastModifiedDate As Date

        ''' <summary>
        ''' Parameterless constructor leaves every field at its default (Nothing for the array,
        ''' False, Date.MinValue), so a message formatter can create an empty instance and then set
        ''' each body member in turn.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Assigns the arguments in the same sequence as their Order values. The array reference is
        ''' stored as given, not copied, so changes the caller makes to its elements afterwards show
        ''' up in this message.
        ''' </summary>
        Public Sub New(ByVal FetchUpdatedVisioFilesResult() As HyDrawCAD_DataInterface.HyDrawDataTestService.VisioFilesData, ByVal IsWholeLibraryUpdated As Boolean, ByVal LastModifiedDate As Date)
            MyBase.New()
            Me.FetchUpdatedVisioFilesResult = FetchUpdatedVisioFilesResult
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
            Me.LastModifiedDate = LastModifiedDate
        End Sub
    End Class

    ''' <summary>
    ''' Wrapped request whose body is written inside one element named by WrapperName, with members
    ''' in Order 0 to 4: LibraryName, DrawingNames, IsWholeLibraryUpdated, CreatedDate,
    ''' IsVisioUpdate. Both the wrapper name and the order have to match what the service reads.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFiles", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchNewVisioFilesRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public LibraryName As String

        ''' <summary>
        ''' Elements are declared As Object rather than String, so each element is written with its
        ''' runtime type, and the serializer must be able to handle whatever type the caller places
        ''' in the array.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public DrawingNames() As Object

        ''' <summary>
        ''' FetchNewVisioFilesResponse has a field with the same name at Order 1, so after a call
        ''' there are two copies of this flag; read the response copy for the value the service sent
        ''' back.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)> _
        Public IsWholeLibraryUpdated As Boolean

        ''' <summary>
        ''' CreatedDate also appears in FetchNewVisioFilesResponse, at Order 2; as with the flag
        ''' above, the response field rather than this one holds what came back.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)> _
        Public CreatedDate As Date

        ''' <summary>
        ''' Unlike the flag and the date, IsVisioUpdate exists only on the request side; no reply
        ''' class in this namespace carries it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)> _
        Public IsVisioUpdate As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Parameter order mirrors the body Order 0 to 4 exactly, so positional calls and the wire
        ''' layout line up one to one.
        ''' </summary>
        Public Sub New(ByVal LibraryName As String, ByVal DrawingNames() As Object, ByVal IsWholeLibraryUpdated As Boolean, ByVal CreatedDate As Date, ByVal IsVisioUpdate As Boolean)
            MyBase.New()
            Me.LibraryName = LibraryName
            Me.DrawingNames = DrawingNames
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
            Me.CreatedDate = CreatedDate
            Me.IsVisioUpdate = IsVisioUpdate
        End Sub
    End Class

    ''' <summary>
    ''' Reply for FetchNewVisioFiles, shaped like FetchUpdatedVisioFilesResponse except that its
    ''' date is called CreatedDate instead of LastModifiedDate. Because element names come from
    ''' field names, the two replies cannot be read with each other's class.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFilesResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchNewVisioFilesResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public FetchNewVisioFilesResult() As HyDrawCAD_DataInterface.HyDrawDataTestService.VisioFilesData

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public IsWholeLibraryUpdated As Boolean

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>
        Public CreatedDate As Date

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Stores the array reference and the two values without copying or checking them; a
        ''' Nothing array is kept as Nothing.
        ''' </summary>
        Public Sub New(ByVal FetchNewVisioFilesResult() As HyDrawCAD_DataInterface.HyDrawDataTestService.VisioFilesData, ByVal IsWholeLibraryUpdated As Boolean, ByVal CreatedDate As Date)
            MyBase.New()
            Me.FetchNewVisioFilesResult = FetchNewVisioFilesResult
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
            Me.CreatedDate = CreatedDate
        End Sub
    End Class

    ''' <summary>
    ''' Six-member request at Orders 0 to 5. Its field names differ in spelling from the Visio
    ''' requests (Libraryname, IsWholeLibUpdated), and since element names follow field names, those
    ''' spellings must stay exactly as they are.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchDatabaseForModifiedSymbolsAndServerDate", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchDatabaseForModifiedSymbolsAndServerDateRequest

        ''' <summary>
        ''' HyDrawSerialNo is spelled with a capital D here, while the linked-component requests use
        ''' HydrawSerialNo; XML element names are case-sensitive, so the two are different elements.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public HyDrawSerialNo As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public Libraryname As String

        ''' <summary>
        ''' Object-typed array at Order 2, carried the same way as in the Visio requests.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)> _
        Public DrawingNames() As Object

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)> _
        Public IsWholeLibUpdated As Boolean

        ''' <summary>
        ''' Lowercase lastModifiedDate at Order 4. The matching reply field at Order 1 of the
        ''' response uses the same lowercase name, while TotalUpdatedSymbols uses LastModifiedDate,
        ''' so the casing has to be kept per class.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)> _
        Public lastModifiedDate As Date

        ''' <summary>
        ''' DiskID is the last member, at Order 5; in the two linked-component requests it is also
        ''' last, but at Order 21.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5)> _
        Public DiskID As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets all six fields positionally in Order sequence. Three of them are Strings (serial
        ''' number, library name, disk id) at positions 1, 2 and 6, so a swap between them compiles
        ''' without complaint.
        ''' </summary>
        Public Sub New(ByVal HyDrawSerialNo As String, ByVal Libraryname As String, ByVal DrawingNames() As Object, ByVal IsWholeLibUpdated As Boolean, ByVal lastModifiedDate As Date, ByVal DiskID As String)
            MyBase.New()
            Me.HyDrawSerialNo = HyDrawSerialNo
            Me.Libraryname = Libraryname
            Me.DrawingNames = DrawingNames
            Me.IsWholeLibUpdated = IsWholeLibUpdated
            Me.lastModifiedDate = lastModifiedDate
            Me.DiskID = DiskID
        End Sub
    End Class

    ''' <summary>
    ''' Reply pairing a DataTable result (Order 0) with lastModifiedDate (Order 1); the date field
    ''' shares its name and casing with the request's Order 4 member.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchDatabaseForModifiedSymbolsAndServerDateResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchDatabaseForModifiedSymbolsAndServerDateResponse

        ''' <summary>
        ''' A DataTable is serialized along with its schema and rows, and serialization fails if the
        ''' table has no TableName. On the client it arrives as a separate DataTable instance, so
        ''' editing it changes nothing on the service side.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public FetchDatabaseForModifiedSymbolsAndServerDateResult As System.Data.DataTable

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public lastModifiedDate As Date

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Keeps the table reference as passed; no clone is made, so the caller and this message
        ''' share one table.
        ''' </summary>
        Public Sub New(ByVal FetchDatabaseForModifiedSymbolsAndServerDateResult As System.Data.DataTable, ByVal lastModifiedDate As Date)
            MyBase.New()
            Me.FetchDatabaseForModifiedSymbolsAndServerDateResult = FetchDatabaseForModifiedSymbolsAndServerDateResult
            Me.lastModifiedDate = lastModifiedDate
        End Sub
    End Class

    ''' <summary>
    ''' Mirrors FetchDatabaseForModifiedSymbolsAndServerDateRequest member for member, with one
    ''' difference: Order 4 holds CreatedDate instead of lastModifiedDate. The element name at that
    ''' position is the only thing that tells the two messages apart apart from the wrapper.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchDatabaseForNewSymbolsAndServerDate", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchDatabaseForNewSymbolsAndServerDateRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public HyDrawSerialNo As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public Libraryname As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)> _
        Public DrawingNames() As Object

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)> _
        Public IsWholeLibUpdated As Boolean

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)> _
        Public CreatedDate As Date

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5)> _
        Public DiskID As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Same positional layout as the modified-symbols constructor, so call sites can be
        ''' switched between the two by changing only the class name and the meaning of the date
        ''' argument.
        ''' </summary>
        Public Sub New(ByVal HyDrawSerialNo As String, ByVal Libraryname As String, ByVal DrawingNames() As Object, ByVal IsWholeLibUpdated As Boolean, ByVal CreatedDate As Date, ByVal DiskID As String)
            MyBase.New()
            Me.HyDrawSerialNo = HyDrawSerialNo
            Me.Libraryname = Libraryname
            Me.DrawingNames = DrawingNames
            Me.IsWholeLibUpdated = IsWholeLibUpdated
            Me.CreatedDate = CreatedDate
            Me.DiskID = DiskID
        End Sub
    End Class

    ''' <summary>
    ''' Reply carrying a DataTable at Order 0 and CreatedDate at Order 1, the new-symbols
    ''' counterpart of the modified-symbols reply.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchDatabaseForNewSymbolsAndServerDateResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchDatabaseForNewSymbolsAndServerDateResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public FetchDatabaseForNewSymbolsAndServerDateResult As System.Data.DataTable

        ''' <summary>
        ''' The date is named CreatedDate in both this reply and its request, consistently with
        ''' FetchNewVisioFiles and its reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public CreatedDate As Date

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal FetchDatabaseForNewSymbolsAndServerDateResult As System.Data.DataTable, ByVal CreatedDate As Date)
            MyBase.New()
            Me.FetchDatabaseForNewSymbolsAndServerDateResult = FetchDatabaseForNewSymbolsAndServerDateResult
            Me.CreatedDate = CreatedDate
        End Sub
    End Class

    ''' <summary>
    ''' Smallest request in the set: a single string member, wrapped in a GetData element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetData", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class GetDataRequest

        ''' <summary>
        ''' The lowercase field name str becomes the element name, and GetDataResponse also carries
        ''' a str at Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public str As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal str As String)
            MyBase.New()
            Me.str = str
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class GetDataResponse

        ''' <summary>
        ''' DataTable at Order 0, ahead of the returned str; the same TableName requirement applies
        ''' when this table is serialized.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public GetDataResult As System.Data.DataTable

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public str As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Takes the table first and the string second, matching their Order values.
        ''' </summary>
        Public Sub New(ByVal GetDataResult As System.Data.DataTable, ByVal str As String)
            MyBase.New()
            Me.GetDataResult = GetDataResult
            Me.str = str
        End Sub
    End Class

    ''' <summary>
    ''' The request sends a whole DataTable along with the serial number, not just a key. The reply
    ''' class has a table with the same name, so the table travels in both directions.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUserDetails", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchUserDetailsRequest

        ''' <summary>
        ''' Srno at Order 0; this is the only class that names the serial number this way, as
        ''' opposed to HyDrawSerialNo or HydrawSerialNo.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public Srno As String

        ''' <summary>
        ''' A DataTable placed in a request is serialized like any other table, so it needs a
        ''' TableName before the call is made.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public UserDetails As System.Data.DataTable

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Srno As String, ByVal UserDetails As System.Data.DataTable)
            MyBase.New()
            Me.Srno = Srno
            Me.UserDetails = UserDetails
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUserDetailsResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchUserDetailsResponse

        ''' <summary>
        ''' Boolean at Order 0 defaults to False, so an instance made with the parameterless
        ''' constructor reads as a False result.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public FetchUserDetailsResult As Boolean

        ''' <summary>
        ''' Order 1 table with the same name as the request's table; after a call the caller holds
        ''' two distinct table instances, and only this one reflects the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public UserDetails As System.Data.DataTable

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal FetchUserDetailsResult As Boolean, ByVal UserDetails As System.Data.DataTable)
            MyBase.New()
            Me.FetchUserDetailsResult = FetchUserDetailsResult
            Me.UserDetails = UserDetails
        End Sub
    End Class

    ''' <summary>
    ''' Count request with a library name and two dates, at Orders 0 to 2; both dates are value
    ''' types and are always sent, even when they are left at Date.MinValue.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="TotalUpdatedSymbols", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class TotalUpdatedSymbolsRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public LibraryName As String

        ''' <summary>
        ''' UpdatedServerDate has no counterpart in the reply; only LastModifiedDate comes back.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public UpdatedServerDate As Date

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)> _
        Public LastModifiedDate As Date

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Both trailing parameters are Date, so swapping UpdatedServerDate and LastModifiedDate at
        ''' a call site compiles silently; named arguments avoid that.
        ''' </summary>
        Public Sub New(ByVal LibraryName As String, ByVal UpdatedServerDate As Date, ByVal LastModifiedDate As Date)
            MyBase.New()
            Me.LibraryName = LibraryName
            Me.UpdatedServerDate = UpdatedServerDate
            Me.LastModifiedDate = LastModifiedDate
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="TotalUpdatedSymbolsResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class TotalUpdatedSymbolsResponse

        ''' <summary>
        ''' Integer result at Order 0; it defaults to 0, which the parameterless constructor leaves
        ''' in place until the body member is set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public TotalUpdatedSymbolsResult As Integer

        ''' <summary>
        ''' Capitalised LastModifiedDate, matching the request's Order 2 field in this pair only.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public LastModifiedDate As Date

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal TotalUpdatedSymbolsResult As Integer, ByVal LastModifiedDate As Date)
            MyBase.New()
            Me.TotalUpdatedSymbolsResult = TotalUpdatedSymbolsResult
            Me.LastModifiedDate = LastModifiedDate
        End Sub
    End Class

    ''' <summary>
    ''' Same members as FetchNewVisioFilesRequest, except that Order 3 holds a DataTable named
    ''' tempTableNew where the older request has CreatedDate. The two requests are therefore not
    ''' interchangeable, even though their other four members line up.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFiles_new", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchNewVisioFiles_newRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public LibraryName As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public DrawingNames() As Object

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)> _
        Public IsWholeLibraryUpdated As Boolean

        ''' <summary>
        ''' DataTable at Order 3, sent with its schema; as with every table in these messages, it
        ''' must have a TableName to serialize.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)> _
        Public tempTableNew As System.Data.DataTable

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)> _
        Public IsVisioUpdate As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Positional order matches Order 0 to 4, with the table taking the slot the older
        ''' constructor gives to a Date.
        ''' </summary>
        Public Sub New(ByVal LibraryName As String, ByVal DrawingNames() As Object, ByVal IsWholeLibraryUpdated As Boolean, ByVal tempTableNew As System.Data.DataTable, ByVal IsVisioUpdate As Boolean)
            MyBase.New()
            Me.LibraryName = LibraryName
            Me.DrawingNames = DrawingNames
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
            Me.tempTableNew = tempTableNew
            Me.IsVisioUpdate = IsVisioUpdate
        End Sub
    End Class

    ''' <summary>
    ''' Two-member reply: the VisioFilesData array and the flag. Unlike FetchNewVisioFilesResponse
    ''' it has no date member, so no server date comes back from this operation.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFiles_newResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchNewVisioFiles_newResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public FetchNewVisioFiles_newResult() As HyDrawCAD_DataInterface.HyDrawDataTestService.VisioFilesData

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public IsWholeLibraryUpdated As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Stores the array reference unchanged; Nothing is kept as Nothing.
        ''' </summary>
        Public Sub New(ByVal FetchNewVisioFiles_newResult() As HyDrawCAD_DataInterface.HyDrawDataTestService.VisioFilesData, ByVal IsWholeLibraryUpdated As Boolean)
            MyBase.New()
            Me.FetchNewVisioFiles_newResult = FetchNewVisioFiles_newResult
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
        End Sub
    End Class

    ''' <summary>
    ''' Counterpart of FetchNewVisioFiles_newRequest for changed files. Order 3 holds
    ''' tempTableModify, and all other members match by name and position.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFiles_new", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchUpdatedVisioFiles_newRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public LibraryName As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public DrawingNames() As Object

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)> _
        Public IsWholeLibraryUpdated As Boolean

        ''' <summary>
        ''' Table at Order 3 takes the position the date parameter holds in the other Visio
        ''' requests.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)> _
        Public tempTableModify As System.Data.DataTable

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)> _
        Public IsVisioUpdate As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Constructor layout is identical to FetchNewVisioFiles_newRequest, apart from the table
        ''' parameter's name.
        ''' </summary>
        Public Sub New(ByVal LibraryName As String, ByVal DrawingNames() As Object, ByVal IsWholeLibraryUpdated As Boolean, ByVal tempTableModify As System.Data.DataTable, ByVal IsVisioUpdate As Boolean)
            MyBase.New()
            Me.LibraryName = LibraryName
            Me.DrawingNames = DrawingNames
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
            Me.tempTableModify = tempTableModify
            Me.IsVisioUpdate = IsVisioUpdate
        End Sub
    End Class

    ''' <summary>
    ''' Reply with the array at Order 0 and the flag at Order 1, and no date, the same shape as
    ''' FetchNewVisioFiles_newResponse under different element names.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFiles_newResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class FetchUpdatedVisioFiles_newResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public FetchUpdatedVisioFiles_newResult() As HyDrawCAD_DataInterface.HyDrawDataTestService.VisioFilesData

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public IsWholeLibraryUpdated As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal FetchUpdatedVisioFiles_newResult() As HyDrawCAD_DataInterface.HyDrawDataTestService.VisioFilesData, ByVal IsWholeLibraryUpdated As Boolean)
            MyBase.New()
            Me.FetchUpdatedVisioFiles_newResult = FetchUpdatedVisioFiles_newResult
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
        End Sub
    End Class

    ''' <summary>
    ''' Request with 22 body members at Orders 0 to 21. Three property groups (name plus two values)
    ''' fill Orders 6 to 14, their conditions follow at 15 to 17, and then come UnitType, MaxData,
    ''' IsMyOnlineData and DiskID.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedCompDataNew", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class GetLinkedCompDataNewRequest

        ''' <summary>
        ''' HydrawSerialNo, lowercase d, a different element name from the HyDrawSerialNo used by
        ''' the symbol requests.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public HydrawSerialNo As String

        ''' <summary>
        ''' compTypeId is a String here, while the search request's ComponentTypeId is an Integer,
        ''' so a value moved between the two needs a conversion.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public compTypeId As String

        ''' <summary>
        ''' String array, unlike the Object arrays in the Visio requests, so every element is
        ''' written as a string.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)> _
        Public manufacturer() As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)> _
        Public modelCode As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)> _
        Public symbolName As String

        ''' <summary>
        ''' Integer at Order 5 that defaults to 0 when it is not set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5)> _
        Public libraryID As Integer

        ''' <summary>
        ''' First of three parallel groups: param1, param1value1 and param1value2 at Orders 6 to 8,
        ''' then param2 at 9 to 11 and param3 at 12 to 14. Each group's condition sits apart from it
        ''' at Orders 15 to 17.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6)> _
        Public param1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7)> _
        Public param1value1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8)> _
        Public param1value2 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=9)> _
        Public param2 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=10)> _
        Public param2value1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=11)> _
        Public param2value2 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=12)> _
        Public param3 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=13)> _
        Public param3value1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=14)> _
        Public param3value2 As String

        ''' <summary>
        ''' Conditions for the three groups at Orders 15 to 17, placed before UnitType; the search
        ''' request names its conditions propCond and places them after UnitType.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=15)> _
        Public Param1Cond As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=16)> _
        Public Param2Cond As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=17)> _
        Public Param3Cond As String

        ''' <summary>
        ''' Enum-typed member at Order 18; the parameterless constructor leaves it at the enum's
        ''' zero value.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=18)> _
        Public UnitType As HyDrawCAD_DataInterface.HyDrawDataTestService.SettingsEnumUnitType


        ''' <summary>
        ''' MaxData at Order 19 is sent here and also comes back at Order 1 of
        ''' GetLinkedCompDataNewResponse, so after a call the response copy holds the returned
        ''' value.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=19)> _
        Public MaxData As Integer

        ''' <summary>
        ''' Boolean at Order 20 that defaults to False.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=20)>
        Public IsMyOnlineData As Boolean


        ''' <summary>
        ''' DiskID is last at Order 21, the same position it holds in
        ''' GetSearchDataBaseModelNewRequest.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=21)>
        Public DiskID As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Twenty-two positional parameters, fifteen of them Strings next to each other, so
        ''' transposing, for example, param1value1 and param1value2 compiles without complaint;
        ''' named arguments keep call sites correct. Values are assigned in Order sequence, and the
        ''' manufacturer array is stored by reference.
        ''' </summary>
        Public Sub New(ByVal HydrawSerialNo As String, ByVal compTypeId As String, ByVal manufacturer() As String, ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String, ByVal param2 As String, ByVal param2value1 As String, ByVal param2value2 As String, ByVal param3 As String, ByVal param3value1 As String, ByVal param3value2 As String, ByVal Param1Cond As String, ByVal Param2Cond As String, ByVal Param3Cond As String, ByVal UnitType As HyDrawCAD_DataInterface.HyDrawDataTestService.SettingsEnumUnitType, ByVal MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String)
            MyBase.New()
            Me.HydrawSerialNo = HydrawSerialNo
            Me.compTypeId = compTypeId
            Me.manufacturer = manufacturer
            Me.modelCode = modelCode
            Me.symbolName = symbolName
            Me.libraryID = libraryID
            Me.param1 = param1
            Me.param1value1 = param1value1
            Me.param1value2 = param1value2
            Me.param2 = param2
            Me.param2value1 = param2value1
            Me.param2value2 = param2value2
            Me.param3 = param3
            Me.param3value1 = param3value1
            Me.param3value2 = param3value2
            Me.Param1Cond = Param1Cond
            Me.Param2Cond = Param2Cond
            Me.Param3Cond = Param3Cond
            Me.UnitType = UnitType
            Me.MaxData = MaxData
            Me.IsMyOnlineData = IsMyOnlineData
            Me.DiskID = DiskID
        End Sub
    End Class

    ''' <summary>
    ''' Reply holding a DataTable at Order 0 and the MaxData value at Order 1.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedCompDataNewResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class GetLinkedCompDataNewResponse

        ''' <summary>
        ''' The result table is rebuilt on the client from the serialized schema and rows, so it is
        ''' an independent instance.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public GetLinkedCompDataNewResult As System.Data.DataTable

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public MaxData As Integer

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Table first, integer second, matching their Order values.
        ''' </summary>
        Public Sub New(ByVal GetLinkedCompDataNewResult As System.Data.DataTable, ByVal MaxData As Integer)
            MyBase.New()
            Me.GetLinkedCompDataNewResult = GetLinkedCompDataNewResult
            Me.MaxData = MaxData
        End Sub
    End Class

    ''' <summary>
    ''' Search request with 22 members at Orders 0 to 21. Its layout differs from
    ''' GetLinkedCompDataNewRequest: there are no symbolName or libraryID members, the property
    ''' groups start at Order 4, and SearchBy and ApplicationID come before UnitType.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNew", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)> _
    Public Class GetSearchDataBaseModelNewRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)> _
        Public HydrawSerialNo As String

        ''' <summary>
        ''' Integer ComponentTypeId, where the linked-component request uses a String named
        ''' compTypeId.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
        Public ComponentTypeId As Integer

        ''' <summary>
        ''' String array at Order 2, the same position and type as in the linked-component request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)> _
        Public manufacturer() As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)> _
        Public modelCode As String

        ''' <summary>
        ''' Property groups here occupy Orders 4 to 12 rather than 6 to 14, so copying members from
        ''' the linked-component request has to go by name, not by position.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)> _
        Public param1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5)> _
        Public param1value1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6)> _
        Public param1value2 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7)> _
        Public param2 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8)> _
        Public param2value1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=9)> _
        Public param2value2 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=10)> _
        Public param3 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=11)> _
        Public param3value1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=12)> _
        Public param3value2 As String

        ''' <summary>
        ''' SearchBy at Order 13 and ApplicationID at Order 14 exist only in this request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=13)> _
        Public SearchBy As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=14)> _
        Public ApplicationID As Integer

        ''' <summary>
        ''' UnitType at Order 15, three places earlier than in the linked-component request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=15)> _
        Public UnitType As HyDrawCAD_DataInterface.HyDrawDataTestService.SettingsEnumUnitType

        ''' <summary>
        ''' propCond1 to propCond3 at Orders 16 to 18 follow UnitType, whereas Param1Cond to
        ''' Param3Cond come before it in the other request; the element names differ as well.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=16)> _
        Public propCond1 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=17)> _
        Public propCond2 As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=18)> _
        Public propCond3 As String

        ''' <summary>
        ''' MaxData at Order 19, the same position as in the linked-component request. Unlike that
        ''' request, no reply class in this namespace returns it for this operation.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=19)>
        Public MaxData As Integer

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=20)>
        Public IsMyOnlineData As Boolean


        ''' <summary>
        ''' DiskID is the final member at Order 21; both linked searches therefore end with the same
        ''' three members, MaxData, IsMyOnlineData and DiskID.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=21)>
        Public DiskID As String


        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Parameters follow Order 0 to 21 one for one. Because this sequence differs from the
        ''' linked-component constructor even where the names match, reusing an argument list
        ''' between the two will misplace values without any compile error.
        ''' </summary>
        Public Sub New(ByVal HydrawSerialNo As String, ByVal ComponentTypeId As Integer, ByVal manufacturer() As String, ByVal modelCode As String, ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String, ByVal param2 As String, ByVal param2value1 As String, ByVal param2value2 As String, ByVal param3 As String, ByVal param3value1 As String, ByVal param3value2 As String, ByVal SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As HyDrawCAD_DataInterface.HyDrawDataTestService.SettingsEnumUnitType, ByVal propCond1 As String, ByVal propCond2 As String, ByVal propCond3 As String, ByVal MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String)
            MyBase.New()
            Me.HydrawSerialNo = HydrawSerialNo
            Me.ComponentTypeId = ComponentTypeId
            Me.manufacturer = manufacturer
            Me.modelCode = modelCode
            Me.param1 = param1
            Me.param1value1 = param1value1
            Me.param1value2 = param1value2
            Me.param2 = param2
            Me.param2value1 = param2value1
            Me.param2value2 = param2value2
            Me.param3 = param3
            Me.param3value1 = param3value1
            Me.param3value2 = param3value2
            Me.SearchBy = SearchBy
            Me.ApplicationID = ApplicationID
            Me.UnitType = UnitType
            Me.propCond1 = propCond1
            Me.propCond2 = propCond2
            Me.propCond3 = propCond3
            Me.MaxData = MaxData
            Me.IsMyOnlineData = IsMyOnlineData
            Me.DiskID = DiskID
        End Sub
    End Class

End Namespace
