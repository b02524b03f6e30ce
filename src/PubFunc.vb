Friend Class PubFunc
    ''' <summary>
    ''' Appends item to the list, with split between items.
    ''' </summary>
    Friend Shared Sub AppItemToList(ByVal item As String, ByRef list As String, Optional ByVal split As String = ",")
        If String.IsNullOrEmpty(list) Then
            list = item
        Else
            list = list & split & item
        End If
    End Sub

    ''' <summary>
    ''' True when item is one of the comma-separated values of attribute key on the node with id
    ''' section in the menu-state document.
    ''' </summary>
    Friend Shared Function ItemExists(ByVal item As String, ByVal key As String, ByVal section As String) As Boolean
        Dim node As System.Xml.XmlElement = CustomUIState.getNode(section)
        If node Is Nothing Then Return False
        Return Split(node.GetAttribute(key), ",").Contains(item)
    End Function
End Class
