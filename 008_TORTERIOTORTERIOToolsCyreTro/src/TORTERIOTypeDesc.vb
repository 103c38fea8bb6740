'*****************************************************************************************************************************************************************************
'Namespace TORTERIO.TORTERIOTools.CyreTro
'Class TORTERIOTypeDesc
'CyreTro is a simple helper class to create a user-defined Type for the Properties-Window
'This is a copy of the internal System.Data.ToTypeDescriptor class
'See also: http://msdn.microsoft.com/msdnmag/issues/03/08/NETMatters/default.aspx
'
' Function AddProperty              : Adds a property to the list
' Function GetAllProperties         : Creates the finally private propertycollection
' Sub ValueChanged                  : Delegated method of property object
' Event PropertyValueChanged        : Raised after a property value has changed
'*****************************************************************************************************************************************************************************
Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports System.Reflection

''' <summary>
''' Exposes run-time properties to a property grid. Each property is a column of pPropTable holding
''' its name, description and read-only flag, plus an entry in pValues holding its value.
''' Descriptors of the optional parent type are listed after them.
''' </summary>
<Serializable()> _
Public Class TORTERIOTypeDesc
    Implements ICustomTypeDescriptor, IDisposable

    Const OutputWarningsToTORTERIOMessages As Boolean = False

    'Private control variables
    Private pPropTable As DataTable
    Private pPropDescColl As PropertyDescriptorCollection
    ''' <summary>
    ''' Values live only here, keyed by property name. pPropTable has columns but no rows and is
    ''' used only for column metadata.
    ''' </summary>
    Private pValues As Hashtable
    ''' <summary>
    ''' The lists from here to pEditors are parallel to pPropTable.Columns: entry i belongs to
    ''' column i. They are only appended to when a new name is added. The converter and editor
    ''' overloads of AddProperty overwrite the last slot, which the base overload appended for a new
    ''' name.
    ''' </summary>
    Private pCategories As ArrayList
    Private pStrArr As ArrayList
    Private pIDArr As ArrayList
    Private pDataTypes As ArrayList
    Private pDisplayNames As ArrayList
    Private pTypeConverters As ArrayList
    Private pEditors As ArrayList
    Private pCallerClass As Object
    ''' <summary>
    ''' Write-back to CallerClass is wired only in GetAllProperties. Both this flag and CallerClass
    ''' must be set before the grid asks for the properties.
    ''' </summary>
    Private pChangeValueAutomatic As Boolean = False
    Private pParentClassType As Type
    Private pDisposed As Boolean = False

    'New object for Property event notifying
    '--------------------------------------------------------------------------------------------------------------------------------
    'Notes:
    '* If ChangeValueAutomatic is set to True, then TORTERIOTypeDesc reflects back all changes to the property grid into the assigned class

    'TORTERIOTypeDesc constructor
    '--------------------------------------------------------------------------------------------------------------------------------
    ' This method sets the ParentClassType and initializes the variables
    Public Sub New(Optional ByRef ParentClassType As Type = Nothing)
        ' With Nothing, only the properties added through AddProperty are listed.
        pParentClassType = ParentClassType
        pPropTable = New DataTable("Properties")

        pCategories = New ArrayList
        pStrArr = New ArrayList
        pIDArr = New ArrayList
        pDataTypes = New ArrayList
        pDisplayNames = New ArrayList
        pTypeConverters = New ArrayList
        pEditors = New ArrayList
        pValues = New Hashtable()

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        On Error Resume Next
        ' pDisposed is set outside this check, so a second Dispose call does nothing.
        If Not Me.pDisposed Then
            If disposing Then
                Me.pPropTable.Dispose()
            End If

            Me.pPropTable = Nothing

            If (Not Me.pPropDescColl Is Nothing) Then
                Me.pPropDescColl.Clear()
                Me.pPropDescColl = Nothing
            End If

            Me.pCategories.Clear()
            Me.pCategories = Nothing

            Me.pStrArr.Clear()
            Me.pStrArr = Nothing

            Me.pIDArr.Clear()
            Me.pIDArr = Nothing

            Me.pDataTypes.Clear()
            Me.pDataTypes = Nothing

            Me.pDisplayNames.Clear()
            Me.pDisplayNames = Nothing

            Me.pTypeConverters.Clear()
            Me.pTypeConverters = Nothing

            Me.pEditors.Clear()
            Me.pEditors = Nothing

            Me.pCallerClass = Nothing
        End If
        Me.pDisposed = True

        On Error GoTo 0
    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose

        Me.Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    'Name:           AddProperty   
    'Assignment:    Adds a property to the list
    'Parameters:       
    '               Name        name of the property
    '               DisplayName name of the display name
    '               PropType    type of the property
    '               Description description of the property
    '               Value       value of the property
    '               Category    category of the property
    'Returnvalue:   not used
    '================================================================================================================================
    Public Sub AddProperty(ByVal Name As String, _
                            ByVal DisplayName As String, _
                            ByVal PropType As Type, _
                            ByVal Description As String, _
                            ByVal Value As Object, _
                            ByVal Category As String, _
                            Optional ByVal StrArr() As String = Nothing, _
                            Optional ByVal IDArr() As Integer = Nothing, _
                            Optional ByVal isReadOnly As Boolean = False)

        ' A new name appends one column and one entry to every parallel list. A name that already
        ' exists only gets its value replaced; its type, display name, category, pick list,
        ' converter and editor stay as first added.
        On Error Resume Next

        'Define new datacolumn with name Name
        Dim NewDC As New DataColumn(Name)

        'Description into caption
        NewDC.Caption = Description

        'Can property be edited
        NewDC.ReadOnly = isReadOnly

        'Check, if column has not yet been defined
        If pPropTable.Columns.Contains(Name) = False Then
            'Add the property to the table - else, only the value will be newly assigned
            pPropTable.Columns.Add(NewDC)

            'Define property name first in hashtable
            pValues.Add(Name, Nothing)

            'Assign value of property
            Me(Name) = Value

            'Remember the data type
            pDataTypes.Add(PropType)

            'Remember the category
            pCategories.Add(Category)

            'Remember the StrArr
            pStrArr.Add(StrArr)

            'Remember the IDArr
            pIDArr.Add(IDArr)

            'Remember the Displayname
            pDisplayNames.Add(IIf(DisplayName Is Nothing, "", DisplayName).ToString)

            'Remember the TypeConverter
            If StrArr Is Nothing Then
                ' Boolean properties get the yes/no converter only when no pick list is given.
                If Not PropType Is Nothing AndAlso PropType.Equals(GetType(Boolean)) Then
                    pTypeConverters.Add(New TORTERIOTypeConv_Boolean())
                Else
                    ' Nothing here makes the descriptor fall back to the default converter for its
                    ' PropertyType.
                    pTypeConverters.Add(Nothing)
                End If
            Else
                If IDArr Is Nothing Then
                    ' Names alone give a plain pick list whose chosen text is stored as the value.
                    pTypeConverters.Add(New TORTERIOTypeConv_StringArray(StrArr))
                Else
                    ' With IDs the grid shows names but stores the matching ID, so IDArr and
                    ' StrArr must be index-aligned.
                    pTypeConverters.Add(New TORTERIOTypeConf_IDNamePair(IDArr, StrArr))
                End If
            End If

            'Remember the Editor
            pEditors.Add(Nothing)

        Else
            'otherwise only the value will be newly asigned
            Me(Name) = Value
        End If

        On Error GoTo 0
    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub AddProperty(ByVal Name As String, _
                            ByVal DisplayName As String, _
                            ByVal PropType As Type, _
                            ByVal Description As String, _
                            ByVal Value As Object, _
                            ByVal Category As String, _
                            ByVal MyTypeConverter As System.ComponentModel.TypeConverter, _
                            Optional ByVal StrArr() As String = Nothing, _
                            Optional ByVal IDArr() As Integer = Nothing, _
                            Optional ByVal isReadOnly As Boolean = False)

        ' Add Property with basic code
        AddProperty(Name, DisplayName, PropType, Description, Value, Category, StrArr, IDArr, isReadOnly)
        ' Set a custom TypeConverter on the named property, new or already there
        pTypeConverters.Item(pPropTable.Columns.IndexOf(Name)) = MyTypeConverter

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub AddProperty(ByVal Name As String, _
                            ByVal DisplayName As String, _
                            ByVal PropType As Type, _
                            ByVal Description As String, _
                            ByVal Value As Object, _
                            ByVal Category As String, _
                            ByVal Editor As Object, _
                            Optional ByVal StrArr() As String = Nothing, _
                            Optional ByVal IDArr() As Integer = Nothing, _
                            Optional ByVal isReadOnly As Boolean = False)

        ' Add Property with basic code
        AddProperty(Name, DisplayName, PropType, Description, Value, Category, StrArr, IDArr, isReadOnly)
        ' Set a custom Editor on the named property, new or already there
        pEditors.Item(pPropTable.Columns.IndexOf(Name)) = Editor

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------
    Protected Overridable Function GetAllProperties() As PropertyDescriptorCollection

        On Error Resume Next

        ' With no columns the upper bound is -1, which yields an empty array rather than an error.
        Dim PropDesc() As System.ComponentModel.PropertyDescriptor = New PropertyDescriptor(pPropTable.Columns.Count - 1) {}

        ' Every dynamic property carries this object's own class-level attributes. With none, the
        ' bound -1 again gives an empty array.
        Dim Atts() As System.Attribute = New System.Attribute(GetAttributes.Count - 1) {}
        Dim prop As TORTERIOTypeDescProperty

        'Get attributes of custom descriptor first
        Dim i As Integer = 0

        For i = 0 To GetAttributes.Count - 1
            Atts(i) = GetAttributes(i)
        Next

        'Loop through all available columns and create property objects
        For i = 0 To pPropTable.Columns.Count - 1

            ' Index i must match the parallel lists. IsArray on the Integer index is False, so
            ' every property is passed as not expandable.
            prop = New TORTERIOTypeDescProperty(pPropTable.Columns(i), _
                                            pDataTypes(i), _
                                            pDisplayNames(i), _
                                            pCategories(i), _
                                            IsArray(i), _
                                            Atts)

            'Assign TypeConverter to property
            prop.TORTERIOTypeConverter = pTypeConverters(i)

            'Assign Editor to property
            prop.Editor = pEditors(i)

            ' Each call builds fresh descriptors, so the handler is attached once per new
            ' descriptor. A change to ChangeValueAutomatic or CallerClass takes effect on the next
            ' call.
            If Me.pChangeValueAutomatic And Not Me.pCallerClass Is Nothing Then
                ' assign caller class for reverse data exchange
                prop.CallerClass = Me.pCallerClass
                ' assign event handler for delegation
                AddHandler prop.ValueChanged, AddressOf Me.ValueChanged
            End If
            ' set parent descriptor for reverse data exchange
            prop.ParentDescriptor = Me

            PropDesc(i) = prop

        Next

        ' The collection is rebuilt and replaced on every call, including calls from
        ' GetDefaultProperty.
        Me.pPropDescColl = New PropertyDescriptorCollection(PropDesc)

        ' get base class property descriptors
        If Not Me.pParentClassType Is Nothing Then
            ' Parent-type descriptors are appended after the dynamic ones and keep their own
            ' GetValue and SetValue. The grid still passes this object as their component, because
            ' GetPropertyOwner returns Me.
            Dim objEnumerator As System.Collections.IEnumerator = System.ComponentModel.TypeDescriptor.GetProperties(Me.pParentClassType).GetEnumerator
            While objEnumerator.MoveNext
                Me.pPropDescColl.Add(CType(objEnumerator.Current, System.ComponentModel.PropertyDescriptor))
            End While
            ' The enumerator is released only if it supports IDisposable.
            If TypeOf objEnumerator Is IDisposable Then
                CType(objEnumerator, IDisposable).Dispose()
            End If
        End If

        Return Me.pPropDescColl

    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Private Sub ValueChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' find assigned property
        Dim ObjectType As System.Type = Me.pCallerClass.GetType
        ' Only public instance properties of the caller object are searched. The first one whose
        ' name equals the changed property's name gets the value.
        Dim PropInfo As System.Reflection.PropertyInfo() = ObjectType.GetProperties(BindingFlags.Instance Or BindingFlags.Public)
        Dim i As Integer
        If Not PropInfo Is Nothing AndAlso PropInfo.Length > 0 Then
            For i = 0 To PropInfo.Length - 1
                If PropInfo(i).Name = e.PropertyName Then
                    ' The value is read back through the descriptor, so it is what SetValue just
                    ' stored in pValues. Reflection does not convert it, so it must be assignable
                    ' to the caller's property type.
                    PropInfo(i).SetValue(Me.pCallerClass, CType(sender, TORTERIOTypeDescProperty).GetValue(Me), Nothing)
                    Exit For
                End If
            Next
        End If
        ' Raised even when no caller property matched. This handler is attached only when
        ' write-back is active, so PropertyValueChanged fires only with ChangeValueAutomatic True
        ' and CallerClass set.
        RaiseEvent PropertyValueChanged(sender, e)
    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------
    <System.ComponentModel.TypeConverterAttribute("ExpandableObjectConverter")> _
    Default Public Property Item(ByVal Name As String) As Object
        Get
            ' A name not in pValues returns Nothing instead of failing.
            Return pValues(Name)
        End Get
        Set(ByVal Value As Object)
            ' Setting an unknown name adds a value with no column, so it never appears in the
            ' grid.
            pValues(Name) = Value
        End Set
    End Property

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Event PropertyValueChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

    <System.ComponentModel.Browsable(False)> _
    Public Property CallerClass() As Object
        Get
            Return Me.pCallerClass
        End Get
        Set(ByVal Value As Object)
            Me.pCallerClass = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property ChangeValueAutomatic() As Boolean
        Get
            Return Me.pChangeValueAutomatic
        End Get
        Set(ByVal Value As Boolean)
            Me.pChangeValueAutomatic = Value
        End Set
    End Property

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        ' The True argument makes TypeDescriptor skip this object's own ICustomTypeDescriptor.
        ' Without it the call would come straight back here and recurse. The other pass-through
        ' methods below rely on the same argument.
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        On Error Resume Next
        Dim pdc As System.ComponentModel.PropertyDescriptorCollection
        Dim pd As System.ComponentModel.PropertyDescriptor

        ' This rebuilds the whole collection. The first dynamic property is the default, otherwise
        ' the first parent-type property, and Nothing when both are empty.
        pdc = GetAllProperties()
        If Not pdc Is Nothing AndAlso pdc.Count > 0 Then
            pd = pdc.Item(0)
        Else
            pd = Nothing
        End If
        On Error GoTo 0
        Return pd
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    ' Summary:Check-Methode for a certain EditorType.
    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return GetAllProperties()
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' The attribute filter is ignored; the full set is always returned.
        Return GetAllProperties()
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Returning Me makes the grid pass this object as the component to GetValue and SetValue,
        ' which cast it to TORTERIOTypeDesc.
        Return Me
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------
    ' This class enables boolean data to be used with the CyreTro class
    ' and be displayed using localized yes/no terms
    Public Class TORTERIOTypeConv_Boolean
        Inherits BooleanConverter

        ''' <summary>
        ''' ConvertFrom yields True only for text that upper-cases to "JA", which matches the "Ja"
        ''' display text. Any other text, including "Nein" or "True", gives False.
        ''' </summary>
        Public Sub New()

        End Sub

        ' Converts the specified data from a String data type
        Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            ' Boolean can be converted from a String
            Return (value.ToString.ToUpper = "JA")
        End Function

        ' Converts the specified data to a String data type
        Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            ' Boolean can be interpreted as a String
            Dim bIsBoolean As Boolean
            ' Boolean.TryParse accepts "True" or "False" in any case. DBNull, Nothing, Nothing-like
            ' text or "1" leave bIsBoolean False and show "Nein".
            If Not IsDBNull(value) AndAlso Not value Is Nothing Then bIsBoolean = Boolean.TryParse(value.ToString, Nothing)

            If bIsBoolean Then
                ' The result is always a String, whatever destinationType was asked for.
                Return IIf(value, "Ja", "Nein").ToString
            Else
                Return "Nein"
            End If
        End Function
    End Class

    '--------------------------------------------------------------------------------------------------------------------------------
    ' This class enables a string array to be added to the CyreTro
    Public Class TORTERIOTypeConv_StringArray
        Inherits StringConverter

        ''' <summary>
        ''' GetStandardValuesExclusive is not overridden, so the StringConverter default allows free
        ''' text as well as picks from this list.
        ''' </summary>
        Private pArr() As String

        Public Sub New(ByVal Arr() As String)
            Me.pArr = Arr
        End Sub

        ' Indicates whether this object supports a standard set of values that can be picked from a list.
        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            ' Define whether the specified data has a standard list of values.
            Return True
        End Function

        ' Returns a collection of standard values for the data type this validator is designed for.
        Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
            ' GetStandardValues should return a TypeConverter.TypeConverter.StandardValuesCollection of
            ' standard values for the data type this validator is designed for.
            Return New TypeConverter.StandardValuesCollection(Me.pArr)
        End Function

    End Class

    '--------------------------------------------------------------------------------------------------------------------------------
    ' This class enables an ID/name pair array to be added to the CyreTro
    Public Class TORTERIOTypeConf_IDNamePair
        Inherits StringConverter

        Private pID() As Integer
        Private pArr() As String

        Public Sub New(ByVal IDArr() As Integer, ByVal NameArr() As String)
            Me.pID = IDArr
            Me.pArr = NameArr
        End Sub

        ' Indicates whether this object supports a standard set of values that can be picked from a list.
        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            ' Define whether the specified data has a standard list of values.
            Return True
        End Function

        ' Returns the collection of names that can be picked from the list.
        Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
            Return New TypeConverter.StandardValuesCollection(Me.pArr)
        End Function

        ' Converts a given value object to the specified type
        Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

            ' Returned when the text matches no name. Example: IDs {10, 20} and names {"A", "B"}:
            ' "B" gives 20, "C" gives -1.
            Dim RetVal As Integer = -1
            ' Initialize because id can be zero
            Dim bFound As Boolean = False

            Dim I As Integer
            For I = Me.pID.GetLowerBound(0) To Me.pID.GetUpperBound(0)
                ' Text must equal a name exactly; the first match wins when names repeat.
                If Me.pArr(I) = CType(value, String) Then
                    RetVal = Me.pID(I)
                    bFound = True
                    Exit For
                End If
            Next I

            ' The boxed Integer ID is returned, so the stored property value is the ID, not the
            ' name.
            Return RetVal

        End Function

        ' Converts the given value object to the specified type
        Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            Dim strRet As String = ""
            Dim bRetOK As Boolean = False

            Dim I As Integer
            For I = Me.pID.GetLowerBound(0) To Me.pID.GetUpperBound(0)
                ' IDs are compared as text, so value may be the Integer or its string form. With
                ' the example above, 20 or "20" both show "B".
                If Me.pID(I).ToString = CType(value, String) Then
                    strRet = Me.pArr(I)
                    bRetOK = True
                    Exit For
                End If
            Next I

            If Not bRetOK Then
                ' An ID not in the list is shown as the StringConverter's own text for the value.
                strRet = MyBase.ConvertTo(context, culture, value, destinationType)
            End If
            Return strRet
        End Function

    End Class

    '*****************************************************************************************************************************************************************************
    ' Class TORTERIOTypeDescProperty
    ' New object for the implementation of the value-change event generator 
    ' Sub New                   : Constructor
    ' Properties                : Just the common properties, the new one is implemented in the constructor
    ' Function GetValue         : Get the value of the property
    ' Function SetValue         : Set the value of the property
    ' Function CanResetValue    : Is it possible to reset the value?
    ' Sub ResetValue            : Get the default value
    ' Function ShouldSerialize  : Special properties
    ' Property GetEditor        : Get the defined editor
    '*****************************************************************************************************************************************************************************
    <Serializable()> _
    Public Class TORTERIOTypeDescProperty
        Inherits PropertyDescriptor

        ''' <summary>
        ''' Used when a property is added with an empty or blank category.
        ''' </summary>
        Private Const pInsertCategoryDefault As String = "Misc"
        Private pDC As DataColumn
        Private pInsertCategory As String
        Private pType As Type
        Private pIsExpandable As Boolean
        Private pDisplayName As String
        Private pConverter As System.ComponentModel.TypeConverter
        Private pTypeDescriptor As TORTERIOTypeDesc
        Private pEditor As Object
        Private pCallerClass As Object

        'Add delegate and event for value changed propagation
        Public Delegate Sub ValueChangedEventHandler(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Public Event ValueChanged As ValueChangedEventHandler

        '--------------------------------------------------------------------------------------------------------------------------------
        Public Sub New(ByVal DataCol As DataColumn, _
                       ByVal PropType As Type, _
                       ByVal DisplayName As String, _
                       ByVal InsCategory As String, _
                       ByVal IsExpandable As Boolean, _
                       ByVal Atts() As Attribute)

            ' The descriptor name is the column name. It is the key into pValues and the name
            ' matched against the caller's properties on write-back.
            MyBase.New(DataCol.ColumnName, Atts)
            pDC = DataCol
            pType = PropType
            ' A category of only spaces counts as blank and also gets the default.
            pInsertCategory = IIf(Not InsCategory Is Nothing AndAlso InsCategory.Trim().Length > 0, InsCategory, pInsertCategoryDefault).ToString
            pIsExpandable = IsExpandable
            pDisplayName = DisplayName
        End Sub

        <System.ComponentModel.Browsable(False)> _
        Public Property TORTERIOTypeConverter() As System.ComponentModel.TypeConverter
            Get
                Return Me.pConverter
            End Get
            Set(ByVal Value As System.ComponentModel.TypeConverter)
                Me.pConverter = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property ParentDescriptor() As TORTERIOTypeDesc
            Get
                Return Me.pTypeDescriptor
            End Get
            Set(ByVal Value As TORTERIOTypeDesc)
                Me.pTypeDescriptor = Value
            End Set
        End Property

        Public Property Editor() As Object
            Get
                Return Me.pEditor
            End Get
            Set(ByVal Value As Object)
                Me.pEditor = Value
            End Set
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary: Caller class to which reverse value changes should be applied.
        Public Property CallerClass() As Object
            Get
                Return Me.pCallerClass
            End Get
            Set(ByVal Value As Object)
                Me.pCallerClass = Value
            End Set
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        Public Overrides ReadOnly Property DisplayName() As String
            Get
                ' An empty display name falls back to the column name.
                If Me.pDisplayName Is Nothing OrElse Me.pDisplayName.Length = 0 Then
                    'Display DC.ColumnName if DisplayName is voided
                    Return pDC.ColumnName
                Else
                    Return Me.pDisplayName
                End If
            End Get
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary:Returns the Description of the property. 
        Public Overrides ReadOnly Property Description() As String
            Get
                ' AddProperty stores the description in the column caption.
                Return pDC.Caption
            End Get
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary:Returns the category ob the property. 
        Public Overrides ReadOnly Property Category() As String
            Get
                Return pInsertCategory
            End Get
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary: Implements the ComponentType attribute.
        ' IMPORTANT - if null, no RequiredAttributeConverters are instanciated!
        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return Nothing
            End Get
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary:Define whether the property is a read only property.
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                ' AddProperty stores the read-only flag on the column.
                Return pDC.ReadOnly
            End Get
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary:Returns the type of the property, String if none is set.
        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                ' A property added with type Nothing is treated as String, which also selects the
                ' default converter and editor.
                If Not pType Is Nothing Then
                    Return pType
                Else
                    Return GetType(String)
                End If

            End Get
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary: Get the value of the property.
        Public Overrides Function GetValue(ByVal component As Object) As Object
            On Error Resume Next
            ' On failure the error is logged at Debug level and the grid gets Nothing.
            GetValue = CType(component, TORTERIOTypeDesc).Item(pDC.ColumnName)
            If Err.Number Then
                TORTERIOMessaging.MessageAdd("Component is defect", "TORTERIO.TORTERIOTools.CyreTro.TORTERIOTypeDescProperty.GetValue", Err, TORTERIOMessaging.MsgTypes.Debug, False, Nothing)
                GetValue = Nothing
            End If
            On Error GoTo 0
        End Function

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary: Set the value of the property.
        Public Overrides Sub SetValue(ByVal Component As Object, ByVal Value As Object)
            On Error Resume Next
            ' ValueChanged is raised only when the store succeeded. Both write-back and
            ' PropertyValueChanged depend on it.
            CType(Component, TORTERIOTypeDesc).Item(pDC.ColumnName) = Value
            If Err.Number = 0 Then
                'raise the event
                RaiseEvent ValueChanged(Me, New PropertyChangedEventArgs(pDC.ColumnName))
            Else
                TORTERIOMessaging.MessageAdd("Component is defect", "TORTERIO.TORTERIOTools.CyreTro.TORTERIOTypeDescProperty.SetValue", Err, TORTERIOMessaging.MsgTypes.Debug, False, Nothing)
            End If
            On Error Resume Next
        End Sub

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary:Define whether the value of the property can be reset.
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            ' If this is called, then restore
            Return True
        End Function

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary:Reset the value of the property.
        Public Overrides Sub ResetValue(ByVal component As Object)
            On Error Resume Next
            ' Reset stores Nothing and raises no ValueChanged. A bound caller object keeps its old
            ' value, and PropertyValueChanged does not fire.
            CType(component, TORTERIOTypeDesc).Item(pDC.ColumnName) = Nothing
            If Err.Number Then
                TORTERIOMessaging.MessageAdd("Component is defect", "TORTERIO.TORTERIOTools.CyreTro.TORTERIOTypeDescProperty.ResetValue", Err, TORTERIOMessaging.MsgTypes.Debug, False, Nothing)
            End If
            On Error GoTo 0
        End Sub

        '--------------------------------------------------------------------------------------------------------------------------------
        ' Summary:Define whether the value of the property should be serialized.
        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            ' False means the property grid never shows a value as changed from its default.
            Return False
        End Function

        '--------------------------------------------------------------------------------------------------------------------------------
        Public Overrides ReadOnly Property Converter() As System.ComponentModel.TypeConverter
            Get
                On Error Resume Next
                Dim cvtRet As TypeConverter = Nothing
                ' A converter set through AddProperty wins. Otherwise the base looks one up from
                ' PropertyType.
                If Not pConverter Is Nothing Then
                    cvtRet = pConverter
                Else
                    cvtRet = MyBase.Converter 'type converter for this class
                End If
                On Error GoTo 0
                Return cvtRet
            End Get
        End Property

        '--------------------------------------------------------------------------------------------------------------------------------
        Public Overrides Function GetEditor(ByVal editorBaseType As System.Type) As Object
            On Error Resume Next
            Dim objRet As Object = Nothing

            ' A custom editor is returned whatever editorBaseType is requested.
            If Not pEditor Is Nothing Then
                objRet = pEditor

            Else
                objRet = MyBase.GetEditor(editorBaseType) 'Editor for this class
            End If
            On Error GoTo 0
            Return objRet
        End Function

    End Class
End Class
