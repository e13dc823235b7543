' Sets clsPropertyRaum.Position as the property grid does, through its property descriptor. A
' rejected value shows frmMessagebox (answered here) and keeps the original position.
Public Class PropertyRaumTests

    <Theory>
    <InlineData(False, "03", "3", Nothing)>
    <InlineData(False, "-2", "2", "kleiner als 1")>
    <InlineData(False, "7", "2", "nur 5 Räume")>
    <InlineData(False, "99999999999", "2", "nur 5 Räume")>
    <InlineData(False, "2,5", "2", "Kommazahlen")>
    <InlineData(True, "2,5", "2", "Kommazahlen")>
    Public Sub Position_takes_whole_room_numbers_from_1_to_the_highest(schweiz As Boolean, eingabe As String, position As String, meldung As String)
        ' The culture flag of the open table plan; the form itself is not built.
        frmTischplan.Tischplan = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(frmTischplan)), frmTischplan)
        frmTischplan.Tischplan.Kultur_Schweiz = schweiz
        Dim raum As New clsPropertyRaum("Terrasse", Color.White.ToArgb(), Color.Black.ToArgb(), 1, "Arial", 8, "2", 5)
        Dim gezeigt As String = Nothing

        Using antwort As New Timer With {.Interval = 50}
            AddHandler antwort.Tick,
                Sub()
                    For Each box In Application.OpenForms.OfType(Of frmMessagebox)().ToArray()
                        gezeigt = box.Controls.OfType(Of Label)().First().Text
                        box.Close()
                    Next
                End Sub
            antwort.Start()
            TypeDescriptor.GetProperties(raum)("Position").SetValue(raum, eingabe)
        End Using

        Assert.Equal(position, raum.Position)
        If meldung Is Nothing Then Assert.Null(gezeigt) Else Assert.Contains(meldung, gezeigt)
    End Sub
End Class
