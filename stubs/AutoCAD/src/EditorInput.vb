' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.EditorInput: the editor of a
' document. It writes prompts and messages to the console and reads the answers from the typed input
' (points "x,y[,z]", handles, "ALL" for a selection, keywords, text); selection sets and filters.
' Plain behaviour that lets the plug-in's code run; it is not the host.

Imports System.Globalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports RtException = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.EditorInput

    ''' <summary>
    ''' The point and keyword prompts write their text to the console and loop over lines from
    ''' CommandInput until an answer parses, matches a keyword, or is Enter or a cancel (^C, the
    ''' cancel item or the end of input), so a run needs its answers queued in order. The selection
    ''' prompts start from the pick-first list kept by SetImpliedSelection. "ALL" and SelectAll take
    ''' the entities of the current space that are not erased, passed through a SelectionFilter that
    ''' walks its typed values recursively into the -4 groups.
    ''' </summary>
    Public Enum PromptStatus
        None = 5000
        OK = 5100
        Keyword = -5005
        Cancel = -5002
        [Error] = -5001
    End Enum

    Public Enum SelectionMethod
        PickPoint = 1
        NonGraphical = 5
    End Enum

    Public Class KeywordCollection
        Private ReadOnly moNames As New List(Of String)

        Public Property [Default] As String = ""

        Public Sub Add(ByVal globalName As String)
            moNames.Add(globalName)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return moNames.Count
            End Get
        End Property

        ''' <summary>The keyword the answer names (in full or its start), Nothing when none.</summary>
        Friend Function Match(ByVal sAnswer As String) As String
            Dim s = sAnswer.Trim()
            If s = "" Then Return Nothing
            Dim sExact = moNames.FirstOrDefault(Function(k) String.Equals(k, s, StringComparison.OrdinalIgnoreCase))
            If sExact IsNot Nothing Then Return sExact
            Return moNames.FirstOrDefault(Function(k) k.StartsWith(s, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Function ToString() As String
            Return String.Join("/", moNames)
        End Function
    End Class

    Public MustInherit Class PromptOptions
        Public Property Message As String = ""
        Public ReadOnly Property Keywords As New KeywordCollection
        Public Property AppendKeywordsToMessage As Boolean = True

        Protected Sub New(ByVal message As String)
            Me.Message = If(message, "")
        End Sub

        Friend Function PromptText() As String
            Dim s = Message.Replace(vbLf, "").Replace(vbCr, "")
            If AppendKeywordsToMessage AndAlso Keywords.Count > 0 Then s &= " [" & Keywords.ToString() & "]"
            If Keywords.Default <> "" Then s &= " <" & Keywords.Default & ">"
            Return s & ": "
        End Function
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions

        Public Property AllowNone As Boolean

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>A point prompt from a base corner; typed answers need no base point.</summary>
    Public Class PromptCornerOptions
        Inherits PromptPointOptions

        Public Sub New(ByVal message As String, ByVal basePoint As Point3d)
            ' basePoint is dropped and these options keep no base point, unlike the host's
            ' PromptCornerOptions, which holds it in BasePoint and drags a rectangle from it.
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptKeywordOptions
        Inherits PromptOptions

        Public Property AllowNone As Boolean

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String = "Select objects"
        Public Property SingleOnly As Boolean
    End Class

    Public MustInherit Class PromptFileOptions
        Inherits PromptOptions

        Public Property Filter As String = ""
        Public Property FilterIndex As Integer

        Protected Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptSaveFileOptions
        Inherits PromptFileOptions

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String

        Friend Sub New(ByVal eStatus As PromptStatus, ByVal sResult As String)
            Status = eStatus
            StringResult = If(sResult, "")
        End Sub
    End Class

    Public Class PromptPointResult
        Inherits PromptResult

        Public ReadOnly Property Value As Point3d

        Friend Sub New(ByVal eStatus As PromptStatus, ByVal sResult As String, ByVal oValue As Point3d)
            MyBase.New(eStatus, sResult)
            Value = oValue
        End Sub
    End Class

    Public Class PromptFileNameResult
        Inherits PromptResult

        Friend Sub New(ByVal eStatus As PromptStatus, ByVal sResult As String)
            MyBase.New(eStatus, sResult)
        End Sub
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet

        Friend Sub New(ByVal eStatus As PromptStatus, ByVal oValue As SelectionSet)
            Status = eStatus
            Value = oValue
        End Sub
    End Class

    Public Class SelectedObject
        Public ReadOnly Property ObjectId As ObjectId
        Public ReadOnly Property SelectionMethod As SelectionMethod

        Friend Sub New(ByVal id As ObjectId, ByVal method As SelectionMethod)
            ObjectId = id
            SelectionMethod = method
        End Sub
    End Class

    ''' <summary>The objects of a selection.</summary>
    Public Class SelectionSet
        Implements IEnumerable

        Private ReadOnly moItems As List(Of SelectedObject)

        Friend Sub New(ByVal oItems As IEnumerable(Of SelectedObject))
            moItems = oItems.ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return moItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SelectedObject
            Get
                Return moItems(index)
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return moItems.Select(Function(o) o.ObjectId).ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moItems.GetEnumerator()
        End Function
    End Class

    ''' <summary>The kind of selection set a prompt gives, as in the host.</summary>
    Public Class SelectionSetDelayMarshalled
        Inherits SelectionSet

        Friend Sub New(ByVal oItems As IEnumerable(Of SelectedObject))
            MyBase.New(oItems)
        End Sub
    End Class

    ''' <summary>
    ''' A selection filter: entity type (0, DXF names, "*" and "," allowed), layer (8), block name (2),
    ''' registered application of the xdata (1001), combined by the -4 operators &lt;AND &lt;OR &lt;NOT.
    ''' </summary>
    Public Class SelectionFilter
        Private ReadOnly maValues As TypedValue()

        Public Sub New(ByVal value As TypedValue())
            maValues = If(value, New TypedValue() {})
        End Sub

        Friend Function Matches(ByVal e As Entity) As Boolean
            Dim i = 0
            Return All(e, i, Nothing)
        End Function

        ''' <summary>Evaluates the values from i up to the closing operator (or the end).</summary>
        Private Function All(ByVal e As Entity, ByRef i As Integer, ByVal sGroup As String) As Boolean
            Dim oResults As New List(Of Boolean)
            While i < maValues.Length
                Dim v = maValues(i)
                i += 1
                If v.TypeCode = -4 Then
                    Dim s = CStr(v.Value).Trim().ToUpperInvariant()
                    If s.EndsWith(">") Then Exit While
                    oResults.Add(All(e, i, s.TrimStart("<"c)))
                Else
                    oResults.Add(One(e, v))
                End If
            End While
            Select Case sGroup
                Case "OR" : Return oResults.Any(Function(b) b)
                ' The host's <NOT takes exactly one operand; here any number are ANDed and then
                ' negated.
                Case "NOT" : Return Not oResults.All(Function(b) b)
                Case "XOR" : Return oResults.Where(Function(b) b).Count() = 1
                Case Else : Return oResults.All(Function(b) b)
            End Select
        End Function

        Private Shared Function One(ByVal e As Entity, ByVal v As TypedValue) As Boolean
            Dim sValue = Convert.ToString(v.Value, CultureInfo.InvariantCulture)
            Select Case v.TypeCode
                Case 0 : Return Wild(e.ObjectId.ObjectClass.DxfName, sValue)
                Case 8 : Return Wild(e.Layer, sValue)
                Case 2 : Return TypeOf e Is BlockReference AndAlso Wild(CType(e, BlockReference).Name, sValue)
                Case 1001 : Return sValue.Split(","c).Any(Function(a) e.GetXDataForApplication(a.Trim()) IsNot Nothing)
                Case 62 : Return e.ColorIndex = CInt(v.Value)
                ' Any other group code throws here, while the host's filters accept other DXF
                ' group codes of the entity.
                Case Else : Throw New RtException(ErrorStatus.InvalidInput, "filter group code " & v.TypeCode & " is not supported")
            End Select
        End Function

        Private Shared Function Wild(ByVal sText As String, ByVal sPatterns As String) As Boolean
            ' Only *, ? and [...] work as wildcards here; # is matched as a literal # in one
            ' comparison and as a digit in the other. The host's @, ., ~ and ` wildcards are taken
            ' literally.
            Return sPatterns.Split(","c).Any(Function(p) sText Like p.Trim().Replace("#", "[#]").ToUpperInvariant() OrElse
                                                           sText.ToUpperInvariant() Like p.Trim().ToUpperInvariant())
        End Function
    End Class

    ''' <summary>The editor of a document: prompts read from the typed input, selections, messages.</summary>
    Public Class Editor
        Private ReadOnly moDoc As Document
        Private moImplied As New List(Of ObjectId)

        Public Event EnteringQuiescentState As EventHandler

        Friend Sub New(ByVal oDoc As Document)
            moDoc = oDoc
        End Sub

        Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity

        Friend Sub RaiseQuiescent()
            RaiseEvent EnteringQuiescentState(Me, EventArgs.Empty)
        End Sub

        Public Sub WriteMessage(ByVal message As String, ParamArray parameter As Object())
            Dim s = If(parameter Is Nothing OrElse parameter.Length = 0, message, String.Format(CultureInfo.InvariantCulture, message, parameter))
            Console.Write(s.Replace(vbLf, Environment.NewLine))
        End Sub

        ''' <summary>Writes the prompt and reads one answer; Nothing means cancelled (^C or end of input).</summary>
        Private Function Ask(ByVal sPrompt As String) As String
            Console.Write(Environment.NewLine & sPrompt)
            Dim s = CommandInput.NextLine()
            If s Is Nothing OrElse s = CommandInput.CancelItem OrElse s.Trim().ToUpperInvariant() = "^C" Then
                Console.WriteLine("*Cancel*")
                Return Nothing
            End If
            Console.WriteLine(s)
            Return s
        End Function

        Friend Shared Function ParsePoint(ByVal s As String, ByRef p As Point3d) As Boolean
            Dim a = s.Split(","c)
            If a.Length < 2 OrElse a.Length > 3 Then Return False
            Dim d(2) As Double
            For i = 0 To a.Length - 1
                If Not Double.TryParse(a(i).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, d(i)) Then Return False
            Next
            p = New Point3d(d(0), d(1), d(2))
            Return True
        End Function

        ''' <summary>Reads "x,y[,z]", a keyword, or Enter (the default keyword, else None).</summary>
        Public Function GetPoint(ByVal options As PromptPointOptions) As PromptPointResult
            While True
                Dim s = Ask(options.PromptText())
                If s Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, "", Nothing)
                If s.Trim() = "" Then
                    If options.Keywords.Default <> "" Then Return New PromptPointResult(PromptStatus.Keyword, options.Keywords.Default, Nothing)
                    If options.AllowNone Then Return New PromptPointResult(PromptStatus.None, "", Nothing)
                    Continue While
                End If
                Dim p As Point3d
                If ParsePoint(s, p) Then Return New PromptPointResult(PromptStatus.OK, "", p)
                Dim k = options.Keywords.Match(s)
                If k IsNot Nothing Then Return New PromptPointResult(PromptStatus.Keyword, k, Nothing)
                Console.WriteLine("Point or option keyword required.")
            End While
            Return Nothing
        End Function

        Public Function GetCorner(ByVal options As PromptCornerOptions) As PromptPointResult
            Return GetPoint(options)
        End Function

        ''' <summary>Reads a keyword; Enter gives the default keyword, else None when allowed.</summary>
        Public Function GetKeywords(ByVal options As PromptKeywordOptions) As PromptResult
            While True
                Dim s = Ask(options.PromptText())
                If s Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
                If s.Trim() = "" Then
                    If options.Keywords.Default <> "" Then Return New PromptResult(PromptStatus.OK, options.Keywords.Default)
                    If options.AllowNone Then Return New PromptResult(PromptStatus.None, "")
                    Continue While
                End If
                Dim k = options.Keywords.Match(s)
                If k IsNot Nothing Then Return New PromptResult(PromptStatus.OK, k)
                Console.WriteLine("Invalid option keyword.")
            End While
            Return Nothing
        End Function

        ''' <summary>Reads a file name; FilterIndex becomes the first filter entry matching its extension.</summary>
        Public Function GetFileNameForSave(ByVal options As PromptSaveFileOptions) As PromptFileNameResult
            Dim s = Ask(If(options.Message = "", "Enter file name", options.Message) & ": ")
            If s Is Nothing OrElse s.Trim() = "" Then Return New PromptFileNameResult(PromptStatus.Cancel, "")
            s = s.Trim()
            Dim aParts = options.Filter.Split("|"c)
            For i = 1 To aParts.Length - 1 Step 2
                If aParts(i).Split(";"c).Any(Function(p) IO.Path.GetFileName(s).ToUpperInvariant() Like p.Trim().ToUpperInvariant()) Then
                    options.FilterIndex = i \ 2
                    Exit For
                End If
            Next
            Return New PromptFileNameResult(PromptStatus.OK, s)
        End Function

        ''' <summary>The selectable entities: those of the current space, not erased.</summary>
        Private Function Selectable(ByVal oFilter As SelectionFilter) As List(Of ObjectId)
            Dim oSpace = CType(moDoc.Database.CurrentSpaceId.Target, BlockTableRecord)
            Return oSpace.Entities.Where(Function(i) Not i.IsErased AndAlso (oFilter Is Nothing OrElse oFilter.Matches(CType(i.Target, Entity)))).ToList()
        End Function

        Private Shared Function Result(ByVal ids As IEnumerable(Of ObjectId), ByVal eMethod As SelectionMethod) As PromptSelectionResult
            Dim a = ids.Distinct().ToList()
            If a.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSetDelayMarshalled(a.Select(Function(i) New SelectedObject(i, eMethod))))
        End Function

        Public Function SelectAll(ByVal filter As SelectionFilter) As PromptSelectionResult
            Return Result(Selectable(filter), SelectionMethod.NonGraphical)
        End Function

        ''' <summary>The pick-first selection (set by SetImpliedSelection or a selection prompt).</summary>
        Public Function SelectImplied() As PromptSelectionResult
            Return Result(moImplied.Where(Function(i) Not i.IsErased), SelectionMethod.PickPoint)
        End Function

        Public Sub SetImpliedSelection(ByVal selectedObjects As ObjectId())
            moImplied = If(selectedObjects, New ObjectId() {}).ToList()
            moDoc.RaiseImpliedSelectionChanged()
        End Sub

        Public Sub SetImpliedSelection(ByVal selectionSet As SelectionSet)
            SetImpliedSelection(If(selectionSet Is Nothing, New ObjectId() {}, selectionSet.GetObjectIds()))
        End Sub

        Public Function GetSelection(ByVal options As PromptSelectionOptions) As PromptSelectionResult
            Return GetSelection(options, Nothing)
        End Function

        ''' <summary>
        ''' Reads "ALL" or handles (hex, separated by spaces or commas); Enter takes the pick-first
        ''' selection. Objects the filter refuses are left out.
        ''' </summary>
        Public Function GetSelection(ByVal options As PromptSelectionOptions, ByVal filter As SelectionFilter) As PromptSelectionResult
            Dim oPicked = moImplied.Where(Function(i) Not i.IsErased AndAlso (filter Is Nothing OrElse filter.Matches(CType(i.Target, Entity)))).ToList()
            While True
                Dim s = Ask(options.MessageForAdding & ": ")
                If s Is Nothing Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                s = s.Trim()
                If s = "" Then Return Result(oPicked, SelectionMethod.PickPoint)
                If s.Equals("ALL", StringComparison.OrdinalIgnoreCase) Then
                    oPicked = Selectable(filter)
                Else
                    Dim oFound As New List(Of ObjectId)
                    Dim bBad = False
                    For Each sHandle In s.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                        Dim l As Long, id As ObjectId = ObjectId.Null
                        If Long.TryParse(sHandle, NumberStyles.HexNumber, CultureInfo.InvariantCulture, l) AndAlso
                            moDoc.Database.TryGetObjectId(New Handle(l), id) AndAlso Not id.IsErased AndAlso TypeOf id.Target Is Entity Then
                            If filter Is Nothing OrElse filter.Matches(CType(id.Target, Entity)) Then oFound.Add(id)
                        Else
                            bBad = True
                        End If
                    Next
                    If bBad Then
                        Console.WriteLine("Type ALL or the handles of the objects.")
                        Continue While
                    End If
                    oPicked = oFound
                End If
                Console.WriteLine(oPicked.Count & " found")
                If options.SingleOnly OrElse oPicked.Count > 0 Then Return Result(oPicked, SelectionMethod.NonGraphical)
            End While
            Return Nothing
        End Function

        ''' <summary>The stand-in draws nothing, so there is nothing to update.</summary>
        Public Sub UpdateScreen()
        End Sub

        Public Sub Regen()
        End Sub

        ''' <summary>The current view: the drawing's extents.</summary>
        Public Function GetCurrentView() As ViewTableRecord
            Dim oDb = moDoc.Database
            ' Unlike the host, which reports the active viewport's view, this recomputes the
            ' database extents, which changes Extmin and Extmax. It leaves a default record when
            ' Extmax.X is below Extmin.X, so a view set by SetCurrentView is not read back.
            oDb.UpdateExt(True)
            Dim v As New ViewTableRecord
            If oDb.Extmax.X >= oDb.Extmin.X Then
                v.CenterPoint = New Point2d((oDb.Extmin.X + oDb.Extmax.X) / 2, (oDb.Extmin.Y + oDb.Extmax.Y) / 2)
                v.Width = Math.Max(oDb.Extmax.X - oDb.Extmin.X, 1)
                v.Height = Math.Max(oDb.Extmax.Y - oDb.Extmin.Y, 1)
            End If
            Return v
        End Function

        Public Sub SetCurrentView(ByVal value As ViewTableRecord)
            ' Only the centre, width and height of the "*Active" viewport record are set, and the
            ' call silently does nothing without that record; the host also applies the view's
            ' direction, target and twist.
            Dim oVp = TryCast(moDoc.Database.ViewportTable.Find("*Active").Target, ViewportTableRecord)
            If oVp Is Nothing Then Return
            oVp.CenterPoint = value.CenterPoint
            oVp.Width = value.Width
            oVp.Height = value.Height
        End Sub
    End Class

End Namespace
