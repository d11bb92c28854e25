''' <summary>
''' Keeps one row per port in parallel arrays that share a 1-based row number. Slot 0 is allocated
''' but never filled, so valid rows run from 1 to Count. Every per-row property reads or writes the
''' row selected by Index, which works like a cursor.
''' </summary>
Class CPortSizeList
    ''' <summary>
    ''' Number of rows added, which is also the highest valid row number.
    ''' </summary>
    Private mvarCount As Integer
    ''' <summary>
    ''' Cursor used by every per-row property. It is not range-checked, so a value outside 0..Count
    ''' raises IndexOutOfRangeException on the next property access.
    ''' </summary>
    Private mvarIndex As Integer
    Private mvarID() As Integer
    Private mvarPortSize() As String
    Private mvarDescription() As String
    Private mvarPortType() As String
    Private mvarMaxPressurePSI() As String
    ''' <summary>
    ''' Ratings are stored as text and converted with CDbl when sorting or searching, so they must
    ''' parse as numbers under the current culture or CDbl throws InvalidCastException.
    ''' </summary>
    Private mvarPressureMaxFlowGPM() As String
    Private mvarReturnMaxFlowGPM() As String
    Private mvarCavityFootprintName() As String
    Private mvarMounting() As String
    Private mvarNominalID() As String
    Private mvarWithOring() As Boolean
    Private mvarWithThroughBoltHoles() As Boolean
    ''' <summary>
    ''' Grows every column by one slot, keeping existing values, and points the cursor at the new
    ''' row. Callers add a row and then set its properties. For example, after three calls Count is
    ''' 3, each array has length 4 and Index is 3.
    ''' </summary>
    Friend Sub AddItem()
        mvarCount = mvarCount + 1
        mvarIndex = mvarCount
        ReDim Preserve mvarID(mvarCount)
        ReDim Preserve mvarPortSize(mvarCount)
        ReDim Preserve mvarDescription(mvarCount)
        ReDim Preserve mvarPortType(mvarCount)
        ReDim Preserve mvarMaxPressurePSI(mvarCount)
        ReDim Preserve mvarPressureMaxFlowGPM(mvarCount)
        ReDim Preserve mvarReturnMaxFlowGPM(mvarCount)
        ReDim Preserve mvarCavityFootprintName(mvarCount)
        ReDim Preserve mvarMounting(mvarCount)
        ReDim Preserve mvarNominalID(mvarCount)
        ReDim Preserve mvarWithOring(mvarCount)
        ReDim Preserve mvarWithThroughBoltHoles(mvarCount)
    End Sub
    Public Property WithThroughBoltHoles() As Boolean
    Get
        WithThroughBoltHoles = mvarWithThroughBoltHoles(mvarIndex)
    End Get
    Set(ByVal value As Boolean)
        mvarWithThroughBoltHoles(mvarIndex) = value
    End Set
    End Property

    Public Property WithOring() As Boolean
    Get
        WithOring = mvarWithOring(mvarIndex)
    End Get
    Set(ByVal value As Boolean)
        mvarWithOring(mvarIndex) = value
    End Set
    End Property

    Public Property NominalID() As String
    Get
        NominalID = mvarNominalID(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarNominalID(mvarIndex) = value
    End Set
    End Property

    Public Property Mounting() As String
    Get
        Mounting = mvarMounting(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarMounting(mvarIndex) = value
    End Set
    End Property

    Public Property CavityFootprintName() As String
    Get
        CavityFootprintName = mvarCavityFootprintName(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarCavityFootprintName(mvarIndex) = value
    End Set
    End Property

    Public Property ReturnMaxFlowGPM() As String
    Get
        ReturnMaxFlowGPM = mvarReturnMaxFlowGPM(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarReturnMaxFlowGPM(mvarIndex) = value
    End Set
    End Property

    Public Property PressureMaxFlowGPM() As String
    Get
        PressureMaxFlowGPM = mvarPressureMaxFlowGPM(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarPressureMaxFlowGPM(mvarIndex) = value
    End Set
    End Property

    Public Property MaxPressurePSI() As String
    Get
        MaxPressurePSI = mvarMaxPressurePSI(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarMaxPressurePSI(mvarIndex) = value
    End Set
    End Property

    Public Property PortType() As String
    Get
        PortType = mvarPortType(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarPortType(mvarIndex) = value
    End Set
    End Property

    Public Property Description() As String
    Get
        Description = mvarDescription(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarDescription(mvarIndex) = value
    End Set
    End Property

    Public Property PortSize() As String
    Get
        PortSize = mvarPortSize(mvarIndex)
    End Get
    Set(ByVal value As String)
        mvarPortSize(mvarIndex) = value
    End Set
    End Property

    Public Property ID() As Integer
    Get
        ID = mvarID(mvarIndex)
    End Get
    Set(ByVal value As Integer)
        mvarID(mvarIndex) = value
    End Set
    End Property

    Public Property Index() As Integer
    Get
        Index = mvarIndex
    End Get
    Set(ByVal value As Integer)
        mvarIndex = value
    End Set
    End Property

    Public ReadOnly Property Count() As Integer
    Get
        Count = mvarCount
    End Get
    End Property

    ''' <summary>
    ''' Starts empty. The single element at index 0 is never used as a row.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCount = 0
        ReDim mvarID(mvarCount)
        ReDim mvarPortSize(mvarCount)
        ReDim mvarDescription(mvarCount)
        ReDim mvarPortType(mvarCount)
        ReDim mvarMaxPressurePSI(mvarCount)
        ReDim mvarPressureMaxFlowGPM(mvarCount)
        ReDim mvarReturnMaxFlowGPM(mvarCount)
        ReDim mvarCavityFootprintName(mvarCount)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Exchange sort on the pressure-line flow rating. For each position i, it compares every later
    ''' row and swaps whenever the later one is smaller, so the smallest remaining rating ends up at
    ''' i. For flows "20","5","10", position 1 becomes "5", then position 2 becomes "10". It costs
    ''' O(n²) comparisons, and rows with equal flows may change their relative order.
    ''' </summary>
    Public Sub SortAscOnFlow()
        Dim i, j As Integer

        With Me
            For i = 1 To mvarCount
                For j = i + 1 To mvarCount
                    If CDbl(mvarPressureMaxFlowGPM(i)) > CDbl(mvarPressureMaxFlowGPM(j)) Then
                        Dim strTemp As String = String.Empty
                        Dim intTemp As Integer = 0
                        Dim blnTemp As Boolean = False

                        ' All columns are swapped together so each port's values stay on one row;
                        ' leaving one out would attach that value to another port. Index is not
                        ' changed, so the cursor now points at whichever row moved into its slot.
                        intTemp = mvarID(i)
                        mvarID(i) = mvarID(j)
                        mvarID(j) = intTemp
                        strTemp = mvarPortSize(i)
                        mvarPortSize(i) = mvarPortSize(j)
                        mvarPortSize(j) = strTemp
                        strTemp = mvarDescription(i)
                        mvarDescription(i) = mvarDescription(j)
                        mvarDescription(j) = strTemp
                        strTemp = mvarPortType(i)
                        mvarPortType(i) = mvarPortType(j)
                        mvarPortType(j) = strTemp
                        strTemp = mvarMaxPressurePSI(i)
                        mvarMaxPressurePSI(i) = mvarMaxPressurePSI(j)
                        mvarMaxPressurePSI(j) = strTemp
                        strTemp = mvarPressureMaxFlowGPM(i)
                        mvarPressureMaxFlowGPM(i) = mvarPressureMaxFlowGPM(j)
                        mvarPressureMaxFlowGPM(j) = strTemp
                        strTemp = mvarReturnMaxFlowGPM(i)
                        mvarReturnMaxFlowGPM(i) = mvarReturnMaxFlowGPM(j)
                        mvarReturnMaxFlowGPM(j) = strTemp
                        strTemp = mvarCavityFootprintName(i)
                        mvarCavityFootprintName(i) = mvarCavityFootprintName(j)
                        mvarCavityFootprintName(j) = strTemp
                        strTemp = mvarMounting(i)
                        mvarMounting(i) = mvarMounting(j)
                        mvarMounting(j) = strTemp
                        strTemp = mvarNominalID(i)
                        mvarNominalID(i) = mvarNominalID(j)
                        mvarNominalID(j) = strTemp
                        blnTemp = mvarWithOring(i)
                        mvarWithOring(i) = mvarWithOring(j)
                        mvarWithOring(j) = blnTemp
                        blnTemp = mvarWithThroughBoltHoles(i)
                        mvarWithThroughBoltHoles(i) = mvarWithThroughBoltHoles(j)
                        mvarWithThroughBoltHoles(j) = blnTemp
                    End If
                Next j
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Returns the row number of the first row whose flow rating for the chosen line reaches Flow.
    ''' This is the smallest adequate port only if rows ascend in that column, and SortAscOnFlow
    ''' orders only the pressure column. It returns 0 for an empty list or when no row qualifies,
    ''' because the loop starts at 1 and result defaults to 0. With pressure flows 5, 10 and 20, a
    ''' Flow of 8 gives 2 and a Flow of 25 gives 0. As the default property it reads as list(True,
    ''' 8.0), and it does not move the cursor.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Pressureline As Boolean, ByVal Flow As Double) As Integer
    Get
        Dim result As Integer
        Dim i As Integer

        With Me
            For i = 1 To mvarCount
                If Pressureline Then
                    ' The >= test accepts a port rated exactly at the requested flow.
                    If CDbl(mvarPressureMaxFlowGPM(i)) >= Flow Then
                        result = i
                        Exit For
                    End If
                Else
                    If CDbl(mvarReturnMaxFlowGPM(i)) >= Flow Then
                        result = i
                        Exit For
                    End If
                End If
            Next i
        End With

        Return result
    End Get
    End Property
End Class
