''' <summary>
''' The settings of one drawing: how item numbers are formed (naming style, separators, start
''' values, grouping of identical models), how they are shown (text size, balloons, assembly IDs)
''' and the numbers last used. CUtility.ReadData/SaveData keep them in the drawing. The enums hold
''' each spelling the program's files use, with equal values where they mean the same.
''' </summary>
Partial Public Class Settings

    Public Enum EnumNamingStyle
        ''' <summary>1, 2, 3 ... after the last number used.</summary>
        Sequential = 0
        ''' <summary>An ISO prefix (e.g. "1.") and the lowest free number: "1.4".</summary>
        ISO = 1
        ISONaming = 1
        ISOPrefixBased = 1
        ''' <summary>The lowest free number with no prefix.</summary>
        ISOPrefixFree = 2
        ''' <summary>Identical models counted after a dot: "4.1", "4.2".</summary>
        DotBased = 3
        ''' <summary>Identical models counted after a hyphen: "4-1", "4-2".</summary>
        HyphenBased = 4
        ''' <summary>Identical models counted by letter: "4A", "4B".</summary>
        AlphaSequential = 5
        ''' <summary>The component group's medium code and its own count: "W3" (spelled two ways).</summary>
        AlphaNumeric = 6
        HyDrawCAD = 6
        ''' <summary>Plain continuous numbering (the Sequential style): identical models are not grouped.</summary>
        ContinuousE = 0
        ''' <summary>Numbering orders by functional group (location or function ascending), by rows, by columns.</summary>
        ByFunctionalGroupsLocationAscending = 7
        ByFunctionalGroupsFunctionAscending = 8
        ByRows = 9
        ByColumns = 10
    End Enum

    Public Enum EnumItemIDSeparator
        None = 0
        Dot = 1
        DotSeparator = 1
        Dash = 2
        DashSeparator = 2
        Hyphen = 2
        HyphenMinus = 2
        Minus = 2
        escLine = 2
        Period = 1
        DotSign = 1
        DashSign = 2
        NoSeparator = 0
    End Enum

    Public Enum EnumItemIDCount
        Count_Numeric = 0
        Count_Alphabetic = 1
        NoSuffix = 1
        Count_Aplhanumeric = 2
        Numeric = 0
        Number = 0
        Alphabetic = 1
        Alphabet = 1
        ''' <summary>The count as letters after the number ("12A"), stripped back to the last digit.</summary>
        AutoCount = 1
        ''' <summary>Two suffix characters ("4AA").</summary>
        TwoSuffix = 3
    End Enum

    Public Enum EnumBalloonType
        None = 0
        Circle = 1
        Oval = 2
        Rectangle = 3
        RoundedRectangle = 4
        Hexagon = 5
    End Enum

    Public Property NamingStyle As EnumNamingStyle = EnumNamingStyle.Sequential
    Public Property AutomaticNumbering As Boolean = True
    ''' <summary>
    ''' Number each component code in its own series (the code is the item ID's prefix).
    ''' </summary>
    Public Property GroupByComponentCode As Boolean
    ''' <summary>
    ''' Identical models (same ModelCode) share one number with a count: "4.1", "4.2".
    ''' </summary>
    Public Property CompGroupIdenticalItems As Boolean
    Public Property CompItemIDStartWith As String = "1"
    Public Property ItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.Dot
    Public Property ComponentItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.Dot
    Public Property ComponentItemIDCount As EnumItemIDCount = EnumItemIDCount.Count_Numeric
    Public Property AccessoryItemIDCount As EnumItemIDCount = EnumItemIDCount.Count_Numeric
    ''' <summary>
    ''' Accessories numbered as sub-items of their component ("12-1") instead of in the main series.
    ''' </summary>
    Public Property DisplayAccessoryItemIDAsPerComponent As Boolean
    Public Property DisplayAccessoryItemID As Boolean = True
    ''' <summary>
    ''' A component with accessories shows the first sub-item number itself ("12-1").
    ''' </summary>
    Public Property DisplayItemIDAsNo1 As Boolean
    Public Property DisplayAssemblyID As Boolean
    Public Property ExcludeAccessories As Boolean

    Public Property HoseItemIDSameAsComponent As Boolean
    Public Property HoseItemIDPrefix As String = "H"
    Public Property HoseItemIDStartWith As String = "1"
    Public Property HoseItemIDSeparator As EnumItemIDSeparator = EnumItemIDSeparator.Dot
    Public Property HoseItemIDCount As EnumItemIDCount = EnumItemIDCount.Count_Numeric
    Public Property HoseGroupIdenticalItems As Boolean

    Public Property ItemIDTextSize As Double = 2.5
    Public Property BalloonType As EnumBalloonType = EnumBalloonType.None
    Public Property AccessoryBalloonType As EnumBalloonType = EnumBalloonType.None
    Public Property HoseBalloonType As EnumBalloonType = EnumBalloonType.None
    Public Property SubSystemBalloonType As EnumBalloonType = EnumBalloonType.None
    ''' <summary>
    ''' The radius of the dot drawn where a connection line ends on another one.
    ''' </summary>
    Public Property ConnectorSize As Double = 0.5

    ''' <summary>
    ''' The item ID and hose ID last given in the Sequential style, and the ISO prefix in use.
    ''' </summary>
    Public Property LastItemIDUsed As String = String.Empty
    Public Property LastHoseIDUsed As String = String.Empty
    Public Property ISOPrefix As String = String.Empty

    ''' <summary>
    ''' Text height of parts-list tables in drawing units, for imperial and for metric drawings.
    ''' </summary>
    Public Property ListTextSizeIN As Double = 0.1
    Public Property ListTextSizeMM As Double = 2.5

End Class
