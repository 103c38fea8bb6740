' Stand-in for the CAD host (AutoCAD / BricsCAD .NET API, Colors): an entity colour that is
' either ByLayer, ByBlock, an index colour (1-255) or a true colour. Not the maker's library.
#If BRX Then
Namespace Teigha.Colors
#Else
Namespace Autodesk.AutoCAD.Colors
#End If

    Public Enum ColorMethod
        ByBlock = 193
        ByLayer = 192
        ByColor = 194
        ByAci = 195
        None = 200
    End Enum

    ''' <summary>immutable colour value</summary>
    Partial Public NotInheritable Class Color
        Private pMethod As ColorMethod = ColorMethod.ByLayer
        Private pIndex As Short = 256
        Private pR As Byte, pG As Byte, pB As Byte

        Public Shared Function FromColorIndex(ByVal method As ColorMethod, ByVal index As Short) As Color
            Dim RetVal As New Color With {.pMethod = method, .pIndex = index}
            If method = ColorMethod.ByLayer Then RetVal.pIndex = 256
            If method = ColorMethod.ByBlock Then RetVal.pIndex = 0
            If index = 256 Then RetVal.pMethod = ColorMethod.ByLayer
            If index = 0 Then RetVal.pMethod = ColorMethod.ByBlock
            Return RetVal
        End Function
        Public Shared Function FromColor(ByVal c As System.Drawing.Color) As Color
            Return New Color With {.pMethod = ColorMethod.ByColor, .pIndex = -1, .pR = c.R, .pG = c.G, .pB = c.B}
        End Function
        Public ReadOnly Property ColorMethod As ColorMethod
            Get
                Return pMethod
            End Get
        End Property
        Public ReadOnly Property ColorIndex As Short
            Get
                Return pIndex
            End Get
        End Property
        Public ReadOnly Property Red As Byte
            Get
                Return pR
            End Get
        End Property
        Public ReadOnly Property Green As Byte
            Get
                Return pG
            End Get
        End Property
        Public ReadOnly Property Blue As Byte
            Get
                Return pB
            End Get
        End Property
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim c As Color = TryCast(obj, Color)
            Return c IsNot Nothing AndAlso c.ToString = ToString()
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return ToString.GetHashCode
        End Function
        Public Overrides Function ToString() As String
            Select Case pMethod
                Case ColorMethod.ByLayer : Return "BYLAYER"
                Case ColorMethod.ByBlock : Return "BYBLOCK"
                Case ColorMethod.ByColor : Return pR & "," & pG & "," & pB
                Case Else : Return pIndex.ToString
            End Select
        End Function
    End Class

End Namespace
