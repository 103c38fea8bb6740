''' <summary>
''' TORTERIOTypeDesc used the way a PropertyGrid uses it: TypeDescriptor, descriptors, converters.
''' </summary>
Public Class TORTERIOTypeDescTests

    ''' <summary>
    ''' Object whose values the grid writes back to.
    ''' </summary>
    Public Class Caller
        ''' <summary>
        ''' The names match the dynamic properties, and the write-back test expects values to reach
        ''' these properties by name.
        ''' </summary>
        Public Property Visible As Boolean
        Public Property Color As String
        Public Property LayerID As Integer
    End Class

    ''' <summary>
    ''' Parent type whose properties are listed after the dynamic ones.
    ''' </summary>
    Public Class ParentType
        Public Property Owner As String
    End Class

    ''' <summary>
    ''' Builds three properties, all in category Layer. Color offers the strings Rot and Gelb, and
    ''' LayerID shows the names A and B but stores the ids 10 and 20.
    ''' </summary>
    Private Shared Function NewDesc(Optional ByVal ParentClassType As Type = Nothing) As TORTERIOTypeDesc
        Dim RetVal As New TORTERIOTypeDesc(ParentClassType)
        RetVal.AddProperty("Visible", "Sichtbar", GetType(Boolean), "shown or not", False, "Layer")
        RetVal.AddProperty("Color", "Farbe", GetType(String), "colour name", "Rot", "Layer", New String() {"Rot", "Gelb"})
        RetVal.AddProperty("LayerID", "Layer", GetType(Integer), "layer", 10, "Layer", New String() {"A", "B"}, New Integer() {10, 20})
        Return RetVal
    End Function

    <Fact>
    Public Sub GridEdit_WritesBackToCallerAndRaisesPropertyValueChanged()
        Dim Desc As TORTERIOTypeDesc = NewDesc()
        Dim Obj As New Caller
        Dim Changed As New List(Of String)
        AddHandler Desc.PropertyValueChanged, Sub(s, e) Changed.Add(e.PropertyName)
        Desc.CallerClass = Obj
        ' Without this flag the second test expects no write-back and no event.
        Desc.ChangeValueAutomatic = True

        Dim Props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Desc)
        ' The values are given as grid text and pass through each property's converter: "Ja"
        ' becomes True, "Gelb" stays a string, and "B" becomes 20.
        For Each Entry In {New String() {"Visible", "Ja"}, New String() {"Color", "Gelb"}, New String() {"LayerID", "B"}}
            Dim Prop As PropertyDescriptor = Props(Entry(0))
            ' GetPropertyOwner supplies the component, as the grid would ask for it.
            Prop.SetValue(Desc.GetPropertyOwner(Prop), Prop.Converter.ConvertFromString(Entry(1)))
        Next

        Assert.True(Obj.Visible)
        Assert.Equal("Gelb", Obj.Color)
        Assert.Equal(20, Obj.LayerID)
        ' The descriptor keeps the converted id 20 as well as the caller.
        Assert.Equal(20, Props("LayerID").GetValue(Desc))
        ' The events follow the order the values were set.
        Assert.Equal({"Visible", "Color", "LayerID"}, Changed.ToArray())
    End Sub

    <Fact>
    Public Sub GridEdit_WithoutChangeValueAutomatic_LeavesCallerAlone()
        Dim Desc As TORTERIOTypeDesc = NewDesc()
        Dim Obj As New Caller
        Dim Fired As Boolean = False
        AddHandler Desc.PropertyValueChanged, Sub(s, e) Fired = True
        Desc.CallerClass = Obj

        ' The value is set directly without a converter; Desc("Color") below reads it back through
        ' the default indexer.
        TypeDescriptor.GetProperties(Desc)("Color").SetValue(Desc, "Gelb")

        Assert.Equal("Gelb", Desc("Color"))
        Assert.Null(Obj.Color)
        Assert.False(Fired)
    End Sub

    <Fact>
    Public Sub BooleanConverter_ShowsAndReadsJaNein()
        Dim Conv As TypeConverter = TypeDescriptor.GetProperties(NewDesc())("Visible").Converter

        Assert.Equal("Ja", Conv.ConvertToString(True))
        Assert.Equal("Nein", Conv.ConvertToString(False))
        ' Nothing is shown as "Nein"; "ja" in lower case is read as True.
        Assert.Equal("Nein", Conv.ConvertToString(Nothing))
        Assert.Equal(True, Conv.ConvertFromString("ja"))
        Assert.Equal(False, Conv.ConvertFromString("Nein"))
    End Sub

    <Fact>
    Public Sub IDNameConverter_MapsBothWays_UnknownNameGivesMinusOne()
        Dim Conv As TypeConverter = TypeDescriptor.GetProperties(NewDesc())("LayerID").Converter

        Assert.Equal({"A", "B"}, Conv.GetStandardValues().Cast(Of String).ToArray())
        Assert.Equal(10, Conv.ConvertFromString("A"))
        ' An unknown name gives −1 rather than an exception.
        Assert.Equal(-1, Conv.ConvertFromString("C"))
        Assert.Equal("B", Conv.ConvertToString(20))
    End Sub

    <Fact>
    Public Sub AddProperty_SameNameAgain_ReplacesOnlyTheValue()
        Dim Desc As TORTERIOTypeDesc = NewDesc()
        ' Adding again with a new display name, type and category changes only the value: the
        ' count stays 3, and "Farbe" and String remain.
        Desc.AddProperty("Color", "Other", GetType(Integer), "other", "Gelb", "Other")

        Dim Props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Desc)
        Assert.Equal(3, Props.Count)
        Assert.Equal("Gelb", Props("Color").GetValue(Desc))
        Assert.Equal("Farbe", Props("Color").DisplayName)
        Assert.Equal(GetType(String), Props("Color").PropertyType)

        ' a converter or an editor given with a name already there goes to that property
        Dim Conv As New TypeConverter
        Dim Editor As New Object
        ' The overload with a TypeConverter sets that property's converter, while the one with a
        ' plain Object sets its editor; LayerID keeps its converter and gets no editor.
        Desc.AddProperty("Color", "Farbe", GetType(String), "colour name", "Rot", "Layer", Conv)
        Desc.AddProperty("Color", "Farbe", GetType(String), "colour name", "Rot", "Layer", Editor)
        Props = TypeDescriptor.GetProperties(Desc)
        Assert.Same(Conv, Props("Color").Converter)
        Assert.Same(Editor, Props("Color").GetEditor(GetType(Drawing.Design.UITypeEditor)))
        Assert.Equal("B", Props("LayerID").Converter.ConvertToString(20))
        Assert.Null(Props("LayerID").GetEditor(GetType(Drawing.Design.UITypeEditor)))
    End Sub

    <Fact>
    Public Sub ParentTypeProperties_ListedAfterDynamicOnes()
        Dim Props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(NewDesc(GetType(ParentType)))

        ' Owner from the parent type comes after the three dynamic properties.
        Assert.Equal({"Visible", "Color", "LayerID", "Owner"}, Props.Cast(Of PropertyDescriptor).Select(Function(p) p.Name).ToArray())
    End Sub

End Class
