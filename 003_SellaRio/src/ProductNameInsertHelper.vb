''' <summary>
''' Pairs a location with a product name; both default to empty strings when omitted.
''' </summary>
Public Class ProductNameInsertHelper
    Public Property Location As String = ""
    Public Property ProductName As String = ""

    Public Sub New(Optional Loc As String = "", Optional PN As String = "")
        Me.Location = Loc
        Me.ProductName = PN
    End Sub
End Class
