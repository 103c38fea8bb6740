''' <summary>
''' Example of CyreTro: a PropertyGrid shows a TORTERIOTypeDesc with a yes/no, a pick-list and an
''' ID/name property. ChangeValueAutomatic writes every change back to the Layer object, whose
''' values the label below the grid shows after each PropertyValueChanged.
''' </summary>
Module mMain

    ''' <summary>
    ''' Caller object the grid writes back to.
    ''' </summary>
    Public Class Layer
        Public Property Visible As Boolean = True
        Public Property Color As String = "Rot"
        Public Property LineTypeID As Integer = 2
    End Class

    Private pLayer As New Layer
    Private pLabel As New Label With {.Dock = DockStyle.Bottom, .Height = 40}

    <STAThread()>
    Public Sub Main()
        Dim Desc As New TORTERIOTypeDesc()
        Desc.AddProperty("Visible", "Sichtbar", GetType(Boolean), "Layer shown or hidden", pLayer.Visible, "Layer")
        Desc.AddProperty("Color", "Farbe", GetType(String), "Colour of the layer", pLayer.Color, "Layer", New String() {"Rot", "Gelb", "Grün"})
        Desc.AddProperty("LineTypeID", "Linientyp", GetType(Integer), "Line type, stored as its ID", pLayer.LineTypeID, "Layer",
                         New String() {"Continuous", "Dashed", "Dotted"}, New Integer() {1, 2, 3})
        Desc.CallerClass = pLayer
        Desc.ChangeValueAutomatic = True
        AddHandler Desc.PropertyValueChanged, AddressOf ShowLayer

        Dim Frm As New Form With {.Text = "CyreTro example", .Size = New Size(400, 300)}
        Frm.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = Desc})
        Frm.Controls.Add(pLabel)
        ShowLayer(Nothing, Nothing)
        Application.Run(Frm)
    End Sub

    ''' <summary>
    ''' Shows the values the Layer object holds now.
    ''' </summary>
    Private Sub ShowLayer(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        pLabel.Text = String.Format("Layer object: Visible={0}, Color={1}, LineTypeID={2}", pLayer.Visible, pLayer.Color, pLayer.LineTypeID)
        Console.WriteLine(pLabel.Text)
    End Sub

End Module
