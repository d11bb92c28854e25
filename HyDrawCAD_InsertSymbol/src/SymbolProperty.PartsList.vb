Imports System.Xml.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem

''' <summary>
''' What the parts list (part 001) asks of a symbol: whether it and its accessories go into the
''' parts list (internal properties IncludeInPartList and IncludeAccessoriesInPartList, "False" to
''' leave out; a symbol without them is included), whether it is a hose, and writing a value edited
''' in the list back to the symbol, its accessories or the system accessories.
''' </summary>
Partial Public Class SymbolProperty

    Public Function IsIncludedinPartList(ByVal oEntity As Entity) As Boolean
        Return Not String.Equals(GetInternal(oEntity.ObjectId, "IncludeInPartList"), "False", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsAccessoryIncludedinPartList(ByVal oEntity As Entity) As Boolean
        Return Not String.Equals(GetInternal(oEntity.ObjectId, "IncludeAccessoriesInPartList"), "False", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True for a symbol of the Hose group or of component type Hose.
    ''' </summary>
    Public Function IsHose(ByVal oEntity As Entity) As Boolean
        Return IsGroup(oEntity.ObjectId, "Hose") OrElse String.Equals(GetComponentType(oEntity), "Hose", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub UpadateDesignPropertyValue(ByVal oEntity As Entity, ByVal oProperty As PropertySpec)
        UpadatePropertyValueByInternalName(oEntity, oProperty, "DesignData")
    End Sub

    Public Sub UpadateModelPropertyValue(ByVal oEntity As Entity, ByVal oProperty As PropertySpec)
        UpadatePropertyValueByInternalName(oEntity, oProperty, "ModelData")
    End Sub

    ''' <summary>
    ''' Writes the property's value to the symbol's section (ModelData or DesignData) under its
    ''' internal name, adding the property when the section lacks it.
    ''' </summary>
    Public Sub UpadatePropertyValueByInternalName(ByVal oEntity As Entity, ByVal oProperty As PropertySpec, ByVal sSection As String)
        WithEntity(oEntity.ObjectId,
            Function(t, e)
                UpdateXml(t, e, Sub(x) SetValue(x, sSection, oProperty.InternalName, oProperty.Value))
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' Writes the property's value to the system accessory of that NameID (e.g. "AccessoryID0",
    ''' matched ignoring case).
    ''' </summary>
    Public Sub SaveSystemAccessory(ByVal NameID As String, ByVal oProperty As PropertySpec)
        SaveAccessoryValue(acDocument.Database.NamedObjectsDictionaryId, NameID, oProperty)
    End Sub

    ''' <summary>
    ''' Writes the property's value to the symbol's accessory of that NameID (matched ignoring case).
    ''' </summary>
    Public Sub SaveAccessoryProperty(ByVal oEntity As Entity, ByVal NameID As String, ByVal oProperty As PropertySpec)
        SaveAccessoryValue(oEntity.ObjectId, NameID, oProperty)
    End Sub

    ''' <summary>
    ''' Shows the symbol's property values in its attributes: each attribute whose tag is the
    ''' internal name of one of its properties (internal, model or design data) gets that value.
    ''' </summary>
    Public Sub UpdateAllDisplayPropertyValue(ByVal SymbolID As ObjectId)
        WithEntity(SymbolID,
            Function(t, e)
                Dim oBlock As BlockReference = TryCast(e, BlockReference)
                Dim oXml As XElement = ReadXml(t, e)
                If oBlock Is Nothing OrElse oXml Is Nothing Then Return False
                For Each oID As ObjectId In oBlock.AttributeCollection
                    Dim oAttribute As AttributeReference = t.GetObject(oID, OpenMode.ForRead)
                    For Each sSection As String In {"InternalProperties", "ModelData", "DesignData"}
                        Dim oNode As XElement = oXml.Element(sSection)?.Elements("Property").FirstOrDefault(Function(p) String.Equals(CStr(p.Attribute("InternalName")), oAttribute.Tag, StringComparison.OrdinalIgnoreCase))
                        If oNode IsNot Nothing Then
                            oAttribute.UpgradeOpen()
                            oAttribute.TextString = If(CStr(oNode.Attribute("Value")), String.Empty)
                            Exit For
                        End If
                    Next
                Next
                Return True
            End Function)
    End Sub

    ''' <summary>
    ''' Draws the balloons of a block reference again (see ReDrawSymbolsBalloons(ObjectId, ...)); the
    ''' caller's transaction stays open.
    ''' </summary>
    Public Sub ReDrawSymbolsBalloons(ByVal acTrans As Transaction, ByVal oBlock As BlockReference, Optional ByVal IsSymbol As Boolean = True, Optional ByVal IsChild As Boolean = False)
        ReDrawSymbolsBalloons(oBlock.ObjectId, IsSymbol, IsChild)
    End Sub

    Private Sub SaveAccessoryValue(ByVal OwnerID As ObjectId, ByVal NameID As String, ByVal oProperty As PropertySpec)
        WithEntity(OwnerID,
            Function(t, e)
                UpdateXml(t, e,
                    Sub(x)
                        Dim oNode As XElement = x.Element("Accessories")?.Elements("Accessory").FirstOrDefault(Function(a) String.Equals(CStr(a.Attribute("NameID")), NameID, StringComparison.OrdinalIgnoreCase))
                        If oNode Is Nothing Then Return
                        Dim oValue As XElement = oNode.Elements("Property").FirstOrDefault(Function(p) String.Equals(CStr(p.Attribute("InternalName")), oProperty.InternalName, StringComparison.OrdinalIgnoreCase))
                        If oValue Is Nothing Then
                            oValue = New XElement("Property", New XAttribute("InternalName", oProperty.InternalName), New XAttribute("DisplayName", If(oProperty.Name, oProperty.InternalName)))
                            oNode.Add(oValue)
                        End If
                        oValue.SetAttributeValue("Value", oProperty.Value)
                    End Sub)
                Return True
            End Function)
    End Sub

End Class
