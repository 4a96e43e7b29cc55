''' <summary>
''' Fills a DsList_cls with two DS_cls items, serializes it to file.xml, deserializes it back, then
''' reads both lists' Count.
''' </summary>
<Obsolete("nur als HowTo")> _
Class testxxx
    Private Sub xxx()
        Dim o1 As New DS_cls
        Dim o2 As New DS_cls
        Dim ll As New DsList_cls
        ll.Add(o1)
        ll.Add(o2)
        ll.Serialize("file.xml")
        Dim ll2 As DsList_cls = DsList_cls.Deserialize("file.xml")
        Dim x As Integer
        x = ll2.Count
        x = ll.Count
    End Sub
End Class
