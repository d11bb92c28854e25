Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' State shared by the event handlers: the objects of the last pick-first selection and whether a
''' command is running.
''' </summary>
Public Module VariablesNFunctions

    ''' <summary>The objects of the last implied (pick-first) selection.</summary>
    Public ImpliedSelectedObjIDs As ObjectId() = New ObjectId() {}

    ''' <summary>Set when a command starts and cleared when it ends.</summary>
    Public mvarIsCommandActive As Boolean = False

    Public ReadOnly Property IsCommandActive As Boolean
        Get
            Return mvarIsCommandActive
        End Get
    End Property

End Module
